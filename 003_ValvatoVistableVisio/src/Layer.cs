using System;
using System.Collections.Generic;
using System.Linq;
using Microsoft.VisualBasic;

namespace Valvato.Vistable.Visio
{
    using Visio = Microsoft.Office.Interop.Visio;

    /// <summary>
    /// Provides methods supporting working with layers of pages of a
    /// Visio document.
    /// </summary>
    public sealed class Layer
    {
        /// <summary>
        /// Standard constructor.
        /// </summary>
        public Layer()
        {
            
        }

        /// <summary>
        /// Determines if a particular layer exists on a specified page.
        /// </summary>
        /// <param name="Page">
        /// The page containing the Layers collection to be searched.
        /// </param>
        /// <param name="LayerName">
        /// The name to search for.
        /// </param>
        /// <returns>
        /// True if the named layer exists on the page.
        /// </returns>
        public static bool LayerExists(Visio.Page Page, string LayerName)
        {
            // Name comparison is ordinal, so it is case- and culture-sensitive; "Layer1" and
            // "layer1" count as different layers.
            foreach (Visio.Layer layr in Page.Layers)
            {
                // A layer whose Name cannot be read is skipped rather than ending the search, so
                // one faulty entry does not hide later matches.
                try
                {
                    if (string.CompareOrdinal(layr.Name, LayerName) == 0)
                    {
                        return true;
                    }
                }
                catch
                {

                }
            }

            return false;
        }

        /// <summary>
        /// Adds a new layer to a specified page if a layer of a particular
        /// name does not already exist there.
        /// </summary>
        /// <param name="Page">
        /// The page to add the new layer to.
        /// </param>
        /// <param name="LayerName">
        /// The name of the layer to be added.
        /// </param>
        /// <returns>
        /// True if the layer was added.
        /// </returns>
        public static bool CreateLayerOnPage(Visio.Page Page, string LayerName)
        {
            Visio.Layer lr = null;
            // Strings.Len returns 0 for a null string, so a null or empty name creates nothing and
            // the method returns false.
            if (Page != null && Strings.Len(LayerName) > 0)
            {
                if (!LayerExists(Page, LayerName))
                {
                    lr = Page.Layers.Add(LayerName);
                }
                else
                {
                    // When the layer already exists it is only looked up, so the method returns
                    // true for both a new and an existing layer.
                    lr = Page.Layers[LayerName];
                }
            }

            return lr != null;
        }


        /// <summary>
        /// Adds a shape to a layer on a particular page.
        /// </summary>
        /// <param name="shp">
        /// The shape to add to the layer.
        /// </param>
        /// <param name="layerName">
        /// The name of the layer from the Layers collection to add the shape to.
        /// The layer will be added for the containing page if it does not
        /// already exist there.
        /// </param>
        /// <param name="preserveSubShapes">
        /// Whether to preserve any children subshapes contained within the parent
        /// shape.
        /// </param>
        public static void PlaceShapeOnLayer(Visio.Shape shp, string layerName, bool preserveSubShapes = false)
        {
            // A null layerName throws here because Length is read before any null check; only an
            // empty name returns quietly.
            if (layerName.Length == 0 || shp == null)
            {
                return;
            }

            Visio.Page pg = null;
            int idx;
            Visio.Document doc = null;
            short prsv = 0;
            if (preserveSubShapes)
            {
                prsv = 1;
            }

            // -1 marks "page not resolved"; it stays -1 if reading ContainingPage, Index or
            // Document throws.
            idx = -1;

            try
            {
                pg = shp.ContainingPage;
                idx = pg.Index;
                doc = pg.Document;
            }
            catch (Exception e)
            {

            }

            // Non-short-circuit & evaluates all three conditions, which only compare values here,
            // so no member is touched on a null reference.
            if (pg != null & doc != null & idx != -1)
            {
                if (LayerCount(shp) > 0)
                {
                    // Counting down from the last index keeps the lower indices valid while each
                    // removal shrinks the shape's layer list; counting up would skip every other
                    // layer.
                    for (int i = LayerCount(shp); i >= 1; i--)
                    {
                        try
                        {
                            // prsv of 1 keeps subshapes on their layers while the parent is
                            // removed; a failure on one layer is swallowed so the loop still tries
                            // the rest.
                            pg.Layers[shp.get_Layer((short)i).Name].Remove(shp, prsv);
                        }
                        catch (Exception e)
                        {

                        }
                    }
                }

                // The existence check is repeated inside CreateLayerOnPage, so this test only
                // saves one call.
                if (!LayerExists(pg, layerName))
                {
                    CreateLayerOnPage(pg, layerName);
                }

                try
                {
                    // If the layer could not be created, the indexer throws and the shape stays on
                    // no layer at all, since its old memberships were already removed.
                    pg.Layers[layerName].Add(shp, prsv);
                }
                catch (Exception e)
                {

                }

                pg = null;
                doc = null;
            }
        }

        /// <summary>
        /// Returns the LayerCount of a shape, or zero if a
        /// Visio error is generated.
        /// </summary>
        /// <param name="shp">
        /// The shape to count the number of layers the shape
        /// is a member of.
        /// </param>
        /// <returns>
        /// The integer number of layers the shape is a member of.
        /// </returns>
        private static int LayerCount(Visio.Shape shp)
        {
            // Any failure reading LayerCount, including a null shape, reads as zero memberships,
            // so callers skip the removal loop instead of throwing.
            int returnVal;
            try
            {
                returnVal = shp.LayerCount;
            }
            catch (Exception e)
            {
                returnVal = 0;
            }

            return returnVal;
        }
    }
}
