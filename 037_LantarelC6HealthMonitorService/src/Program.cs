/*
 * Starts the health monitor service through the service control manager, or as a console program
 * when a user session is interactive. In console mode the protected OnStart and OnStop are called
 * by reflection. A key press sits between start and stop.
 */
using System;
using System.ServiceProcess;

namespace Lantarel.C6.HealthMonitor.Service
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        static void Main()
        {
            var ServicesToRun = new ServiceBase[]
            {
                new HealthMonitorService()
            };

            // True when the program is started from a console or a debugger rather than by the
            // service control manager.
            if (Environment.UserInteractive)
            {
                RunInteractiveServices(ServicesToRun);
            }
            else
            {
                ServiceBase.Run(ServicesToRun);
            }
        }

        private static void RunInteractiveServices(ServiceBase[] servicesToRun)
        {
            Console.WriteLine();
            Console.WriteLine("Start service(s) in interactive mode...");
            Console.WriteLine();

            // OnStart is protected on ServiceBase, so it is looked up as a non-public instance
            // method.
            var onStartMethod = typeof(ServiceBase).GetMethod("OnStart", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            foreach (ServiceBase service in servicesToRun)
            {
                Console.Write("Starting {0} ... ", service.ServiceName);
                // Passes an empty argument array, as a start without arguments would.
                onStartMethod.Invoke(service, new object[] { new string[] { } });
                Console.WriteLine("Started");
            }

            Console.WriteLine();
            Console.WriteLine("Press a key to stop service(s) and terminate process...");
            // Blocks here while the worker threads run. Any key begins shutdown.
            Console.ReadKey();
            Console.WriteLine();

            var onStopMethod = typeof(ServiceBase).GetMethod("OnStop", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic);
            foreach (ServiceBase service in servicesToRun)
            {
                Console.Write("Stopping {0} ... ", service.ServiceName);
                // OnStop takes no parameters, so null is passed as the argument list. Each call
                // returns only after the service's own wait ends.
                onStopMethod.Invoke(service, null);
                Console.WriteLine("Stopped");
            }

            Console.WriteLine();
            Console.WriteLine("Service(s) stopped.");

            // Keeps the console window open under a debugger until a second key is pressed.
            if (System.Diagnostics.Debugger.IsAttached)
            {
                Console.WriteLine();
                Console.Write("=== Press a key to quit ===");
                Console.ReadKey();
            }
        }
    }
}
