/*
 * Runs a one-shot batch conversion of .wrl files to .obj files from the main window's constructor,
 * then ends the application. Proceed picks the inputs from the command line: one file through -i,
 * or a folder through -source. It passes the list to the converter on a background task, waits for
 * it, logs the result and calls Shutdown. The exit code starts at 1 and becomes 0 only when that
 * task did not fault.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.VisualBasic;
using Valvato.Core;

namespace Valvato.Vistable.ConvertToObj
{
    public partial class MainWindow : System.Windows.Window
    {
        private Valvato.Core.Logging.LoggingService _loggingService = new Valvato.Core.Logging.LoggingService();
        /// <summary>
        /// Started in Proceed and stopped in Shutdown, so the logged duration covers the whole run,
        /// including the duplicate-instance check.
        /// </summary>
        private Stopwatch sw = new Stopwatch();

        public MainWindow()
        {
            // Early exits, such as the duplicate-instance shutdown or an exception shown in the
            // message box, leave this value in place.
            Environment.ExitCode = 1; // in case of crucial failure, this will return a code other than 0 to the caller

            // This call is required by the designer.
            InitializeComponent();

            // Logging failures are swallowed so they cannot stop the conversion from running.
            try
            {
                _loggingService.WriteToLogFile("ConvertToObj Started", "Valvato.Vistable.ConvertToObj");
                _loggingService.WriteToLogFile("WrlPath: " + PublicSettingsProperty.Settings.WrlPath, "Valvato.Vistable.ConvertToObj");
                _loggingService.WriteToLogFile("WaveFrontPath: " + PublicSettingsProperty.Settings.WavefrontPath, "Valvato.Vistable.ConvertToObj");
            }
            catch (Exception)
            {
            }

            try
            {
                Proceed();
            }
            catch (Exception)
            {
            }
        }

        private void Proceed()
        {
            try
            {
                sw.Start();

                string procName = Process.GetCurrentProcess().ProcessName;

                // The count includes this process, so a value above 1 means another instance with
                // the same name is already running.
                if (Process.GetProcesses().Count(p => p.ProcessName == procName) > 1)
                {
                    // Process is already running
                    Shutdown(); // quit program
                }
                else
                {
                    // return value
                    Tuple<int, string> lastState = null;

                    CommandLineArgs args = new CommandLineArgs(Environment.GetCommandLineArgs());

                    List<string> files = new List<string>();

                    // -i takes precedence over -source. If the -i file does not exist, or neither
                    // argument is given, the list stays empty and the converter is still called
                    // with it.
                    if (args.get_Contains("-i"))
                    {
                        string source = args["-i"];

                        if (File.Exists(source))
                        {
                            files.Add(source);
                        }
                    }
                    else if (args.get_Contains("-source"))
                    {
                        _loggingService.WriteToLogFile("Cmd-line arg -source: " + args["-source"], "Valvato.Vistable.ConvertToObj.Proceed");

                        // Only the top folder is scanned, and output is looked up under
                        // WavefrontPath rather than the source folder. For example, part.wrl maps
                        // to part.obj there and is queued only if that file is missing or zero
                        // bytes long.
                        foreach (string f in Directory.GetFiles(args["-source"], "*.wrl", SearchOption.TopDirectoryOnly))
                        {
                            string dest = Path.Combine(PublicSettingsProperty.Settings.WavefrontPath, Path.GetFileNameWithoutExtension(f) + ".obj");

                            if (!File.Exists(dest))
                            {
                                // file does not exist in output, add to list
                                files.Add(f);
                            }
                            else
                            {
                                FileInfo info = new FileInfo(dest);

                                if (info.Length == 0)
                                {
                                    // file exist in destination, but is 0 length, add to list
                                    files.Add(f);
                                }
                            }
                        }
                    }

                    Valvato.Vistable.ConvertToObjLibrary.Converter convert = Valvato.Vistable.ConvertToObjLibrary.Converter.GetInstance; // new conversion device

                    lastState = Tuple.Create(0, ""); // declare lastState

                    // The lambda writes the captured lastState, and the Wait below blocks until it
                    // finishes, so the reads after it see the converter's result.
                    Task t = Task.Run(() =>
                    {
                        // conversion goes here, convert listed files declared previously. Save last state to return it
                        lastState = convert.ConvertFiles(files);
                    });

                    try
                    {
                        // Wait rethrows any converter exception wrapped in an AggregateException,
                        // and the task then counts as faulted.
                        t.Wait();
                    }
                    catch (AggregateException ex)
                    {
                        // Keeps the failed count from the start value and replaces the message
                        // with the first inner exception. The exit code below is then 1.
                        lastState = Tuple.Create(lastState.Item1, ex.InnerException.ToString());
                    }
                    catch (Exception)
                    {
                        // something bad happened
                        throw;
                    }

                    try
                    {
                        // Logs the count and then the whole tuple, so the count appears twice
                        // alongside the message.
                        _loggingService.WriteToLogFile("failed files: " + lastState.Item1.ToString() + "; " + lastState.ToString(), "Valvato.Vistable.ConvertToObj");
                    }
                    catch (Exception)
                    {
                    }

                    // ok, done.
                    Environment.ExitCode = t.IsFaulted ? 1 : 0;

                    // Shutting down the program
                    Shutdown();
                }
            }
            catch (Exception ex)
            {
                // Every exception that reaches here was thrown before the exit code could be set
                // to 0, so the caller still gets 1.
                Interaction.MsgBox(ex.ToString());
                Shutdown();
            }
        }

        /// <summary>
        /// Each step has its own try block, so a logging failure cannot keep the application from
        /// ending. Elapsed time is printed with two decimals, so 3.456 s becomes 3.46.
        /// </summary>
        private void Shutdown()
        {
            try
            {
                sw.Stop();
                _loggingService.WriteToLogFile(string.Format("-------------- FINSIHED, Took: {0} s ---------------", sw.Elapsed.TotalSeconds.ToString("F2")), "Valvato.Vistable.ConvertToObj");
            }
            catch (Exception)
            {
            }

            try
            {
                System.Windows.Application.Current.Shutdown();
            }
            catch (Exception ex)
            {
                Interaction.MsgBox(ex.ToString());
            }
        }
    }
}
