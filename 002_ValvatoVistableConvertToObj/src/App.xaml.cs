/*
 * Exposes assembly metadata for the running program through an Info property on the WPF
 * application class.
 */
using System.Windows;

namespace Valvato.Vistable.ConvertToObj
{
    /// <summary>
    /// Interaction logic for App.xaml
    /// </summary>
    public partial class Application : System.Windows.Application
    {
        public Application()
        {
        }

        internal global::Microsoft.VisualBasic.ApplicationServices.AssemblyInfo Info
        {
            get
            {
                // Each read builds a fresh AssemblyInfo over the executing assembly.
                return new global::Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly());
            }
        }
    }
}
