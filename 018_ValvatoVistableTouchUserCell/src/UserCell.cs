/*
 * Reads and writes named user cells on Visio shapes through the Shape helper and keeps the results
 * in static in-memory caches. LeseNutzerZelle and SchreibeNutzerZelle turn away null shapes and
 * shapes with an ID below 1 that are neither pages nor documents. They then hand off to private
 * helpers that consult or update a cache keyed by lower-cased cell name and shape unique ID. After
 * a write, later reads of that cell on that shape return the written value from memory until
 * ResetCache runs. A second cache, keyed by category and id, holds arbitrary objects for callers,
 * and exceptions during writes are logged to UserCell.log.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Valvato.Vistable.Visio;

// ReSharper disable InconsistentNaming
// ReSharper disable UnusedMember.Global
// ReSharper disable UnusedType.Global
// ReSharper disable UnusedParameter.Local
// ReSharper disable ConvertToConstant.Local
// ReSharper disable StyleCop.SA1300

namespace Valvato.Vistable.Touch.UserCell
{
    public class UserCell
    {
        /// <summary>
        /// Outer key is the lower-cased cell name and inner key the shape's unique ID. The value is
        /// the text as last read or written. Being static, it is shared by every caller and every
        /// shape in the process.
        /// </summary>
        private static Dictionary<string, Dictionary<string, string>> _cache = new Dictionary<string, Dictionary<string, string>>();
        /// <summary>
        /// Outer key is a category normalized by ReadVbopCacheItem and UpdateVbopCacheItem, and
        /// inner key a caller-supplied id.
        /// </summary>
        private static Dictionary<string, Dictionary<string, object>> _vbopCache = new Dictionary<string, Dictionary<string, object>>();

        public static string UniqueId(Microsoft.Office.Interop.Visio.Shape shp)
        {
            try
            {
                // visGetOrMakeGUID makes Visio create a GUID on the shape if it has none yet, so
                // the key stays stable across calls.
                return shp.get_UniqueID((short)Microsoft.Office.Interop.Visio.VisUniqueIDArgs.visGetOrMakeGUID);
            }
            catch (Exception exc)
            {
                // Any failure yields an empty string, which the read and write paths then use as
                // the cache key for that shape.
                return string.Empty;
            }
        }

        // Justage-Funktion, falls Shape-Caching auftreten sollte (=mehrfacher Zugriff mit LeseNutzerZelle() liefert keine aktualisierten Werte).
        // Diese Funktion ist ungefährlich, man kann sie aufrufen so oft man will.
        public static void ResetCache()
        {
            _cache.Clear();
        }
        
        // Lies einfach nur die Nutzerzelle 'cellName' von der Form (=Shape-Instanz) 'shp' und liefere deren Wert als String zurück.
        public static string LeseNutzerZelle(
            Microsoft.Office.Interop.Visio.Shape shp,
            string cellName,
            bool useFormula,
            string resultOnError = "1",
            bool universalSyntax = false)
        {
            if (shp == null)
            {
                return resultOnError;
            }
            
            // If reading ID or Type throws, the exception is swallowed and the read goes ahead
            // anyway.
            try
            {
                // passiert manchmal!
                if (shp.ID < 1 && (shp.Type != (int)Microsoft.Office.Interop.Visio.VisShapeTypes.visTypePage) && (shp.Type != (int)Microsoft.Office.Interop.Visio.VisShapeTypes.visTypeDoc))
                {
                    return resultOnError;
                }
            }
            catch (Exception exc)
            {
            }
            
            // Both null and empty results become resultOnError. For example, if the helper throws,
            // the result is "" and the caller gets the default "1".
            string result = ReadUserCellByName(shp, cellName, useFormula, resultOnError, universalSyntax);
            if (string.IsNullOrEmpty(result))
            {
                result = resultOnError;
            }
            
            return result;
        }
        
        // Schreibe nun umgekehrt den String 'value' als String in die Zelle 'cellName' der Form 'shp'.
        public static object SchreibeNutzerZelle(
            ref Microsoft.Office.Interop.Visio.Shape shp,
            string cellName,
            bool useFormula,
            string value,
            bool forceFormula = false,
            bool universalSyntax = false)
        {
            // Returns a boxed false for a null or rejected shape. Otherwise it returns the boxed
            // bool from WriteUserCellByName.
            if (shp == null)
            {
                return false;
            }
            
            try
            {
                // passiert manchmal!
                if (shp.ID < 1 && (shp.Type != (int)Microsoft.Office.Interop.Visio.VisShapeTypes.visTypePage) && (shp.Type != (int)Microsoft.Office.Interop.Visio.VisShapeTypes.visTypeDoc))
                {
                    return false;
                }
            }
            catch (Exception exc)
            {
            }
            
            bool result = WriteUserCellByName(shp, cellName, useFormula, value, forceFormula, universalSyntax);
            
            return result;
        }

        private static string ReadUserCellByName(
            Microsoft.Office.Interop.Visio.Shape shp,
            string cellName,
            bool readFormula,
            string resultOnError = "error",
            bool universalSyntax = false)
        {
            // First, i will try to read the value out of the cache
            var result = string.Empty;
            bool cacheHit = false;
            var shapeId = UniqueId(shp);
            Dictionary<string, string> cache;
            // For a cell name never seen before, an empty inner dictionary is registered here so
            // the fresh read below has somewhere to be stored.
            if (_cache.ContainsKey(cellName.ToLower()))
            {
                cache = _cache[cellName.ToLower()];

                if (cache.ContainsKey(shapeId))
                {
                    result = cache[shapeId];
                    cacheHit = true;
                }
            }
            else
            {
                cache = new Dictionary<string, string>();
                try
                {
                    _cache.Add(cellName.ToLower(), cache);
                }
                catch (Exception addCacheExc)
                {
                }
            }

            if (!cacheHit)
            {
                try
                {
                    // An exception becomes an empty string. That empty result is cached as well,
                    // so later reads of the same cell on the same shape also give empty (turned
                    // into resultOnError by LeseNutzerZelle) until ResetCache.
                    result = Shape.ReadUserCellContent(shp, cellName, readFormula, resultOnError, universalSyntax);
                }
                catch (Exception exc)
                {
                    result = string.Empty;
                }
                
                try
                {
                    cache.Add(shapeId, result);
                }
                catch (Exception exc)
                {
                }
            }
            
            // Applies to cache hits and fresh reads alike. It removes one leading and one trailing
            // double quote, then collapses each doubled single quote. For example, the formula
            // "It''s" becomes It's.
            if (readFormula)
            {
                if ((result != null) && (result.Length > 0))
                {
                    if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(Microsoft.VisualBasic.Strings.Left(result, 1), "\"", false) == 0)
                    {
                        result = Microsoft.VisualBasic.Strings.Right(result, result.Length - 1);
                    }
                    if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(Microsoft.VisualBasic.Strings.Right(result, 1), "\"", false) == 0)
                    {
                        result = Microsoft.VisualBasic.Strings.Left(result, result.Length - 1);
                    }
                }
                result = Microsoft.VisualBasic.Strings.Replace(result, "''", "'", 1, -1, Microsoft.VisualBasic.CompareMethod.Binary);
            }
            
            return result;
        }
        
        private static bool WriteUserCellByName(
            Microsoft.Office.Interop.Visio.Shape shp,
            string cellName,
            bool writeFormula,
            string value,
            bool formulaForce = false,
            bool universalSyntax = false)
        {
            // Strips one leading and one trailing double quote before writing, so "abc" is written
            // as abc. Doubled single quotes are left as they are, unlike on the read path.
            if ((value != null) && (value.Length > 0))
            {
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(Microsoft.VisualBasic.Strings.Left(value, 1), "\"", false) == 0)
                {
                    value = Microsoft.VisualBasic.Strings.Right(value, value.Length - 1);
                }
                if (Microsoft.VisualBasic.CompilerServices.Operators.CompareString(Microsoft.VisualBasic.Strings.Right(value, 1), "\"", false) == 0)
                {
                    value = Microsoft.VisualBasic.Strings.Left(value, value.Length - 1);
                }
            }
            
            bool result;
            // Every exception type gives false and is logged under the same source tag. The cache
            // update below runs whether or not the write succeeded.
            try
            {
                result = Shape.WriteUserCellContent(shp, cellName, writeFormula, value, formulaForce, universalSyntax);
            }
            catch (CellAddException cellAddException)
            {
                result = false;
                WriteToLogFile(cellAddException.ToString(), "vtbo.WriteUserCellContentByCellName");
            }
            catch (CellWriteException cellWriteException)
            {
                result = false;
                WriteToLogFile(cellWriteException.ToString(), "vtbo.WriteUserCellContentByCellName");
            }
            catch (Exception exc)
            {
                result = false;
                WriteToLogFile(exc.ToString(), "vtbo.WriteUserCellContentByCellName");
            }
            
            // The stripped value is cached even after a failed write. A following read then
            // returns this value instead of the cell's actual content until ResetCache clears it.
            Dictionary<string, string> dict;
            if (_cache.ContainsKey(cellName.ToLower()))
            {
                dict = _cache[cellName.ToLower()];
            }
            else
            {
                dict = new Dictionary<string, string>();
                _cache.Add(cellName.ToLower(), dict);
            }
            var shapeId = UniqueId(shp);
            if (dict.ContainsKey(shapeId))
            {
                dict.Remove(shapeId);
            }
            // Remove followed by Add makes the latest write replace any earlier cached value for
            // this shape and cell.
            dict.Add(shapeId, value);
            
            return result;
        }

        private static bool LogIntoConsole
        {
            get
            {
                return false;
            }
        }
        
        /// <summary>
        /// Clears only the object cache. The user cell cache is cleared separately by ResetCache.
        /// </summary>
        public static void ResetVbopCache()
        {
            _vbopCache.Clear();
        }
        
        public static bool ReadVbopCacheItem(string category, string id, ref object result)
        {
            // Lower-cases the category and removes every "get_" and "set_" substring. For example,
            // "Get_Width" and "set_width" both become "width" and share one dictionary. The id
            // stays case-sensitive.
            category = category.ToLower().Replace("get_", "").Replace("set_", "");
            
            if (_vbopCache.ContainsKey(category))
            {
                var cacheDict = _vbopCache[category];
                if (cacheDict.ContainsKey(id))
                {
                    // On a hit the value is passed back through the ref parameter. On a miss,
                    // result keeps whatever the caller passed in and false is returned.
                    result = cacheDict[id];
                    
                    return true;
                }
                
                return false;
            }
            
            {
                // An unknown category gets an empty dictionary registered here, even though
                // nothing is stored in it yet.
                var newCacheDict = new Dictionary<string, object>();
                _vbopCache.Add(category, newCacheDict);
                return false;
            }
        }

        public static void UpdateVbopCacheItem(string category, string id, object value)
        {
            // Uses the same normalization as ReadVbopCacheItem so that reads and updates land in
            // the same category.
            category = category.ToLower().Replace("get_", "").Replace("set_", "");

            System.Collections.Generic.Dictionary<string, object> cacheDict;
            
            if(_vbopCache.ContainsKey(category))
            {
                cacheDict = _vbopCache[category];
            }
            else
            {
                cacheDict = new System.Collections.Generic.Dictionary<string, object>();
                _vbopCache.Add(category, cacheDict);
            }
            
            // Any existing entry is replaced, so the last value stored under an id wins.
            if(cacheDict.ContainsKey(id))
            {
                cacheDict.Remove(id);
            }
            cacheDict.Add(id, value);
        }
        
        private static void WriteToLogFile(string description, string source)
        {
            try
            {
                // Writes one line of the form "time: description [source]", ending in CRLF, to
                // UserCell.log in the configured logging path.
                Valvato.Core.IO.File.WriteTextToFile(
                    Path.Combine(Valvato.Core.PublicSettingsProperty.Settings.LoggingPath, "UserCell.log"),
                    Microsoft.VisualBasic.DateAndTime.Now.ToString() + ": " + description + " [" + source + "]\r\n");
            }
            catch (Exception exc)
            {
            }
        }
    }
}
