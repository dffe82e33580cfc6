/*
 * Chooses how the process runs from its first argument. A console or file switch runs the
 * collector service in the foreground until it reports termination. The registration switch opens
 * the licence wizard. Any other argument is taken as a service name and handed to the service
 * control manager. Logging is configured only when arguments are given, under the common
 * application data folder.
 */
using System;
using QuataRo;
using QuataRo.FlowCollector;
using QuataRo.FlowCollector.Configuration;
using System.ServiceProcess;
using System.IO;
using System.Threading;
using System.Windows.Forms;

static class Program
{
    [STAThread]
    internal static void Main( string[] args )
    {
        string runAs = AppInfo.DefaultServiceName();
        // Registered before anything else, so exceptions raised anywhere below reach the logging
        // handler at the end.
        AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;
        if ( args.Length > 0 )
        {
            runAs = args[0];
            Logger.Configure( Path.Combine( Environment.GetFolderPath( Environment.SpecialFolder.CommonApplicationData ), AppInfo.ServiceFolderName() ), runAs, LogLevels.Info | LogLevels.Warning | LogLevels.Error | LogLevels.Exception );
            if ( runAs == AppInfo.ConsoleSwitch() || runAs == AppInfo.FileSwitch() )
            {
                // A switch without a name runs the default one.
                runAs = args.Length > 1 ? args[1] : AppInfo.DefaultServiceName();
                FlowCollectorService service = new FlowCollectorService( runAs );
                service.RunConsole();

                // Blocks the main thread by polling the flag every 10 ms, so Stop runs only after
                // flowStorage reports the collector terminated.
                while ( !service.flowStorage.IsCollectorTerminated )
                    Thread.Sleep( 10 );

                service.Stop();
            }
            else if ( runAs == AppInfo.RegistrationSwitch() )
                // No encrypted public key ships, so every licence verification in the wizard refuses.
                Application.Run( new RegistrationWizardForm( Application.ProductName, null ) );
            else
            {
                Logger.Status( "FlowCollector 1.6.4513.27280 service is starting" );
                ServiceBase[] ServicesToRun;
                // The first argument becomes the name passed to the service constructor.
                ServicesToRun = new ServiceBase[] { new FlowCollectorService( runAs ) };
                ServiceBase.Run( ServicesToRun );
            }
        }
        else
        {
            // The service control manager may start the program without arguments: the default name.
            ServiceBase.Run( new FlowCollectorService( runAs ) );
        }
    }

    private static void CurrentDomain_UnhandledException( object sender, UnhandledExceptionEventArgs e )
    {
        // The handler only logs. The cast assumes the thrown object is an Exception.
        Logger.Exception( (Exception) e.ExceptionObject );
    }
}
