#pragma warning disable 1591

namespace Valvato.Vistable.Visio.Localization {
    /// <summary>
    ///   A strongly-typed resource class, for looking up localized strings, etc.
    /// </summary>
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    [global::System.Runtime.CompilerServices.CompilerGeneratedAttribute()]
    public class Strings {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal Strings() {
        }
        
        /// <summary>
        ///   Returns the cached ResourceManager instance used by this class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("Valvato.Vistable.Visio.Strings", typeof(Strings).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        /// <summary>
        ///   Overrides the current thread's CurrentUICulture property for all
        ///   resource lookups using this strongly typed resource class.
        /// </summary>
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "details".
        /// </summary>
        public static string details {
            get {
                return ResourceManager.GetString("details", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "ensureRightsReadOnly".
        /// </summary>
        public static string ensureRightsReadOnly {
            get {
                return ResourceManager.GetString("ensureRightsReadOnly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "ensureRightsReadWrite".
        /// </summary>
        public static string ensureRightsReadWrite {
            get {
                return ResourceManager.GetString("ensureRightsReadWrite", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "errorOpeningFile".
        /// </summary>
        public static string errorOpeningFile {
            get {
                return ResourceManager.GetString("errorOpeningFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "errorOpeningLibraryReadOnly".
        /// </summary>
        public static string errorOpeningLibraryReadOnly {
            get {
                return ResourceManager.GetString("errorOpeningLibraryReadOnly", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "errorOpeningLibraryReadWrite".
        /// </summary>
        public static string errorOpeningLibraryReadWrite {
            get {
                return ResourceManager.GetString("errorOpeningLibraryReadWrite", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "errorSavingFile".
        /// </summary>
        public static string errorSavingFile {
            get {
                return ResourceManager.GetString("errorSavingFile", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "fileAlreadyExists".
        /// </summary>
        public static string fileAlreadyExists {
            get {
                return ResourceManager.GetString("fileAlreadyExists", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "fileOwner".
        /// </summary>
        public static string fileOwner {
            get {
                return ResourceManager.GetString("fileOwner", resourceCulture);
            }
        }
        
        /// <summary>
        ///   Looks up the localized string "unknownUser".
        /// </summary>
        public static string unknownUser {
            get {
                return ResourceManager.GetString("unknownUser", resourceCulture);
            }
        }
    }
}
