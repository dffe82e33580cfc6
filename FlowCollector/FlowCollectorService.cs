/*
 * Runs a flow collector as a Windows service. On start it loads or creates a per-service XML
 * config, applies it to a NetFlowCollector and to an aggregator chosen by the config, then starts
 * both. The collector and every aggregator share one FlowsStorage and one exit event, both created
 * in the constructor. Pause stops them; continue reloads the config and rebuilds the aggregator. A
 * reload request, sent as custom command 129 or as any named-pipe message, re-reads the config and
 * restarts whatever is running, and for the Aggregator2 type a named watchdog event is signalled
 * at start and then hourly.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Net;
using System.ServiceProcess;
using System.Timers;
using Microsoft.Win32;
using IPCollector;
using FlowCollector.Aggregator.Standalone;
using System.Windows.Forms;
using System.Diagnostics;
using NamedPipes;
using System.Threading;
using QuataRo.FlowCollector.Storage;
using QuataRo.FlowCollector.Configuration;
using QuataRo.FlowCollector.Protocols;
using QuataRo.Shared.Components;

public sealed class FlowCollectorService : ServiceBase
{
    private System.ComponentModel.IContainer components;
    /// <summary>
    /// Created only in OnStart for the Aggregator2 type and null otherwise, which the hourly timer
    /// handler checks before signalling.
    /// </summary>
    private AggregatorWatchDogEventWaitHandle m_AggregatorWatchDog;
    private IPCollector.FlowCollectorConfig m_CollectorConfig;
    internal FlowsStorage flowStorage;
    private NetFlowCollector m_FlowCollector;
    /// <summary>
    /// Replaced by CreateAggregator on every apply or running reload; it is null until OnStart gets
    /// that far, which OnStop checks.
    /// </summary>
    private CollectorBase m_Aggregator;
    private System.Timers.Timer m_TimerWatchDog;
    private NamedPipes.Server m_CollectorServer;
    private string m_AppDataFolder;
    private string m_ConfigurationPath;
    private string m_ServiceName;
    private ExitTimer m_ExitTimer = new ExitTimer();
    /// <summary>
    /// Unsignalled exit event handed to the collector and to each aggregator built; OnStop closes
    /// it.
    /// </summary>
    private ManualResetEvent m_evExit = new ManualResetEvent(false);
    /// <summary>
    /// Set by OnPause and cleared by OnContinue; the reload path reads it to decide whether
    /// anything is restarted.
    /// </summary>
    private bool m_Paused;

    public FlowCollectorService(string id)
    {
        m_ServiceName = id;
        // The service name is the label prefix plus the id, the same string later given to the
        // pipe server, so the pipe and the service share one name.
        InitializeComponent(Labels.GetLabel18() + id);

        try
        {
            // 60*60*1000 ms is 3,600,000 ms, one hour between watchdog signals; OnStart starts the
            // timer only for the Aggregator2 type.
            m_TimerWatchDog = new System.Timers.Timer(60*60*1000);
            m_TimerWatchDog.Elapsed += (new System.Timers.ElapsedEventHandler(TimerWatchDog_Elapsed));
            flowStorage = new FlowsStorage();
            m_FlowCollector = new NetFlowCollector(flowStorage, m_evExit);

            // When the id is the file switch no pipe server is made, so m_CollectorServer stays
            // null and OnStart skips starting it.
            if (id != AppInfo.FileSwitch())
            {
                m_CollectorServer = new NamedPipes.Server();
                m_CollectorServer.MessageReceived += new NamedPipes.Server.MessageReceivedHandler(CollectorServer_MessageReceived);
                m_CollectorServer.PipeName = Labels.GetLabel18() + id;
            }
        }
        catch (Exception ex)
        {
            // Construction failures are only logged, so later handlers can meet fields that were
            // never set.
            Logger.Exception(StringCache.GetString(888324258), ex);
        }
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }

        base.Dispose(disposing);
    }

    private void InitializeComponent(string id)
    {
        components = new System.ComponentModel.Container();
        ServiceName = id;
        CanPauseAndContinue = true;
    }

    protected override void OnStart(string[] args)
    {
        m_AppDataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), AppInfo.ServiceFolderName());

        // Logging starts at full level until ApplyColectorSettings reconfigures it with the level
        // read from the config.
        Logger.Configure(m_AppDataFolder, m_ServiceName, LogLevels.All);
        Logger.Status(Labels.GetLabel23(), m_ServiceName);

        try
        {
            if (m_CollectorServer != null)
            {
                m_CollectorServer.Start();
                Logger.Status(Labels.GetLabel13());
            }

            // Order matters: the config must be loaded before it is applied, and
            // ApplyColectorSettings creates m_Aggregator, which is started two steps later.
            LoadConfigFile();

            ApplyColectorSettings();
            Logger.Status(Labels.GetLabel07());
            m_FlowCollector.Start();
            Logger.Status(Labels.GetLabel06());
            m_Aggregator.Start();
            Logger.Status(Labels.GetLabel01());
            Logger.Status(Labels.GetLabel20());

            // In file-switch mode the config details are not logged.
            if (m_ServiceName != AppInfo.FileSwitch())
            {
                Logger.Status(Labels.GetLabel11(), m_CollectorConfig.LogLevel.ToString());
                Logger.Status(Labels.GetLabel12(), m_CollectorConfig.TextLogPath);
                Logger.Status(Labels.GetLabel10(), m_CollectorConfig.CompressionMode.ToString());

                if (m_CollectorConfig.AggregateType == FlowCollectorConfig.AggregatorTypeEnum.FileDistributor)
                {
                    Logger.Status(string.Format(Labels.GetLabel24(), m_CollectorConfig.MaxRecordsInBuffer));
                }
                else
                {
                    Logger.Status(Labels.GetLabel14());
                }
            }

            if (m_CollectorConfig.AggregateType == FlowCollectorConfig.AggregatorTypeEnum.Aggregator2)
            {
                m_AggregatorWatchDog = new AggregatorWatchDogEventWaitHandle(AggregatorWatchDogEventWaitHandle.Format(ServiceAggregatorWatchDog.EventName()));

                // A failure to open or to signal the event starts the exit timer, and the hourly
                // timer is still started after either failure.
                if (m_AggregatorWatchDog.EventWaitHandle(Application.ProductName, Registry.LocalMachine) == false)
                {
                    Logger.Error(AggregatorWatchDogEventWaitHandle.Format(StringCache.GetString(888324284)), EventLogEntryType.Error);
                    m_ExitTimer.Start();
                }

                if (m_AggregatorWatchDog.Signal() != WaitHandleResponse.Succeded)
                {
                    Logger.Error(AggregatorWatchDogEventWaitHandle.Format(StringCache.GetString(888324207)), EventLogEntryType.Error);
                    m_ExitTimer.Start();
                }

                m_TimerWatchDog.Start();
            }
        }
        catch (Exception ex)
        {
            Logger.Exception(StringCache.GetString(888324598), ex);
            // Any start-up failure is logged and the service asks to stop, which runs OnStop.
            Stop();
            return;
        }
    }

    protected override void OnStop()
    {
        try
        {
            Logger.Info(Labels.GetLabel26());
            // The watchdog timer stops first so no signal is sent during shutdown; the collector
            // then stops before the aggregator.
            m_TimerWatchDog.Stop();
            m_FlowCollector.Stop();
            Logger.Info(Labels.GetLabel25());

            // The aggregator is still null when start-up failed before it was created.
            if (m_Aggregator != null)
            {
                m_Aggregator.Stop();
            }

            // A failure while stopping the pipe server is ignored so the exit event is still
            // closed and the stop still logged.
            try
            {
                m_CollectorServer.Stop();
            }
            catch
            { }

            if (m_evExit != null)
            {
                m_evExit.Close();
            }
        }
        catch (Exception ex)
        {
            Logger.Exception(StringCache.GetString(888324490), ex);
        }

        Logger.Status(Labels.GetLabel22());
        // Exit code 0 is reported even when the steps above logged an exception.
        this.ExitCode = 0;
    }

    protected override void OnPause()
    {
        // Asks the service control manager for 3000 ms more while the aggregators stop; Mono's
        // mono-service has none to ask, and throws NotImplementedException.
        try { RequestAdditionalTime(3000); } catch (NotImplementedException) { }
        m_FlowCollector.Stop();
        m_Aggregator.Stop();
        // The reload path reads this flag to leave a paused service stopped.
        m_Paused = true;
        Logger.Status(Labels.GetLabel19());
    }

    protected override void OnContinue()
    {
        try
        {
            // Continue re-reads the config and builds a new aggregator, so edits made while paused
            // take effect here.
            LoadConfigFile();
            ApplyColectorSettings();
            m_FlowCollector.Start();
            m_Aggregator.Start();
            m_Paused = false;
            Logger.Status(Labels.GetLabel21());
        }
        catch (Exception ex)
        {
            // A failed continue is only logged, and m_Paused stays true.
            Logger.Exception(Labels.GetLabel17(), ex);
        }
    }

    protected override void OnCustomCommand(int command)
    {
        // Windows passes custom commands in the 128–255 range; 129 asks for a config reload, and
        // every command still reaches the base handler.
        if (command == 129)
        {
            ReloadConfigurationCommand();
        }

        base.OnCustomCommand(command);
    }

    private void CollectorServer_MessageReceived(NamedPipes.Server.Client sender, string message)
    {
       // The message text is not read: any message from a pipe client triggers a reload.
       ReloadConfigurationCommand();
       Logger.Status(StringCache.GetString(888324501));
    }

    private void ReloadConfigurationCommand()
    {
        try
        {
            Logger.Status(Labels.GetLabel16());

            LoadConfigFile();

            // A paused service stays paused: its collectors start again on continue, which reads
            // the config anew.
            bool isRunning = !m_Paused;

            // Runs even while paused, so the collector holds the new settings and source list
            // before it next starts; unlike ApplyColectorSettings this path leaves the log level
            // as it was.
            ApplyCollectorConfiguration();

            if (isRunning)
            {
                Logger.Status(Labels.GetLabel04());
                m_FlowCollector.Stop();
                m_FlowCollector.Start();
                Logger.Status(Labels.GetLabel05());
            }

            // A new aggregator object replaces the old one: the old one is stopped first (its
            // thread would keep the process after OnStop) and the new one started.
            if (isRunning)
            {
                m_Aggregator.Stop();
                CreateAggregator();
                m_Aggregator.Start();
            }

            Logger.Status(Labels.GetLabel15());
        }
        catch (Exception ex)
        {
            Logger.Exception(StringCache.GetString(888324537), ex);
        }
    }

    private void SaveConfigFile()
    {
        // A missing folder still throws to the caller, while a failed serialization below is only
        // logged.
        if (PathHelpers.EnsurePathExists(m_AppDataFolder) == false)
        {
            throw new Exception(StringCache.GetString(888324432));
        }

        // Same path LoadConfigFile builds: the service name plus a fixed suffix inside the app
        // data folder.
        m_ConfigurationPath = Path.Combine(m_AppDataFolder, m_ServiceName + StringCache.GetString(888324471));

        try
        {
            SerializeExtensions.Serializer.ToXMLFile(m_CollectorConfig, m_ConfigurationPath);
        }
        catch (Exception ex)
        {
            Logger.Error(string.Format(StringCache.GetString(888324354), ex.Message));
            return;
        }
    }

    private void LoadConfigFile()
    {
        if (PathHelpers.EnsurePathExists(m_AppDataFolder) == false)
        {
            throw new Exception(StringCache.GetString(888324432));
        }

       m_ConfigurationPath = Path.Combine(m_AppDataFolder, m_ServiceName + StringCache.GetString(888324471));
       Logger.Debug(string.Format(StringCache.GetString(888324391), m_ConfigurationPath));

        // A fresh default config is prepared before reading, so a read failure leaves defaults in
        // place rather than the previous config.
        m_CollectorConfig = new FlowCollectorConfig();
        try
        {
            m_CollectorConfig = SerializeExtensions.Serializer.FromXMLFile<FlowCollectorConfig>(m_CollectorConfig, m_ConfigurationPath);
            m_CollectorConfig.ServiceID = m_ServiceName; //Update Service Name
            // Without command-line arguments this is no file processing.
            m_CollectorConfig.IsFileProcessing = Environment.GetCommandLineArgs().Length > 1 && Environment.GetCommandLineArgs()[1] == AppInfo.FileSwitch();
            PathHelpers.EnsurePathExists(m_CollectorConfig.BinLogPath);
        }
        catch (Exception ex)
        {
            Logger.Exception(ex);
            // For one specific service name, a fixed fallback connection string and the standalone
            // aggregator are used when the file can't be read.
            if (m_ServiceName == StringCache.GetString(888324813))
            {
                m_CollectorConfig.ConnectionString = StringCache.GetString(888324829);
                m_CollectorConfig.AggregateType = FlowCollectorConfig.AggregatorTypeEnum.StandaloneAggregator;
            }
        }

        try
        {
            // The connection string is rewritten to tag the application name with the product
            // version and to turn on asynchronous processing; a string the builder can't parse is
            // left unchanged.
            SqlConnectionStringBuilder stringBuilder = new SqlConnectionStringBuilder(m_CollectorConfig.ConnectionString);
            stringBuilder.ApplicationName = string.Format(StringCache.GetString(888324772), Application.ProductVersion);
            stringBuilder.AsynchronousProcessing = true;
            m_CollectorConfig.ConnectionString = stringBuilder.ConnectionString;
        }
        catch { }

        // On first run no file exists, so a default is written with standalone aggregator options
        // keyed on source and destination IPv4 and IPv6 addresses; it is written after the
        // connection-string rewrite, so the file holds the rewritten string.
        if (File.Exists(m_ConfigurationPath) == false)
        {
            StandaloneAggregatorConfiguration standaloneConfiguration = new StandaloneAggregatorConfiguration();
            standaloneConfiguration.AggregateKeyFields.Add(IPCollector.TemplateType.source_ipv4_address.ToString());
            standaloneConfiguration.AggregateKeyFields.Add(IPCollector.TemplateType.destination_ipv4_address.ToString());
            standaloneConfiguration.AggregateKeyFields.Add(IPCollector.TemplateType.source_ipv6_address.ToString());
            standaloneConfiguration.AggregateKeyFields.Add(IPCollector.TemplateType.destination_ipv6_address.ToString());
            standaloneConfiguration.Storage = new StorageProperties();

            m_CollectorConfig.AggregatorSpecialOptions = SerializeExtensions.Serializer.ToXML(standaloneConfiguration);
            SerializeExtensions.Serializer.ToXMLFile(m_CollectorConfig, m_ConfigurationPath);
        }
    }

    private void ApplyColectorSettings()
    {
        // Reconfigures logging at the config's level, then applies the collector settings and
        // builds a new aggregator for the current config.
        Logger.Configure(m_AppDataFolder, m_ServiceName, m_CollectorConfig.LogLevel);
        ApplyCollectorConfiguration();
        CreateAggregator();
    }

    private void ApplyCollectorConfiguration()
    {
        // LoadConfigFile ignores this check's result; here a missing bin log path stops the apply
        // with an exception.
        if (PathHelpers.EnsurePathExists(m_CollectorConfig.BinLogPath) == false)
       {
            throw new Exception(string.Format(StringCache.GetString(888324675), m_CollectorConfig.BinLogPath));
        }

        m_FlowCollector.SetConfig(m_CollectorConfig);
        m_FlowCollector.SubscribeStatusChanged(new EventHandler(FlowCollector_StatusChanged));

        // The list is rebuilt from scratch on each apply, from active flow sources only; an
        // address that doesn't parse, such as a host name, is logged and skipped while the rest
        // are still added.
        m_FlowCollector.IgnoredAddresses = new List<IPAddress>();
        foreach (FlowSource source in m_CollectorConfig.FlowSources)
        {
            try
            {
                if (source.IsActive)
                {
                    m_FlowCollector.IgnoredAddresses.Add(IPAddress.Parse(source.Address));
                }
            }
            catch (Exception ex)
            {
                Logger.Error(string.Format(StringCache.GetString(888324717), source.Address, ex.Message));
            }
        }
    }

    /// <summary>
    /// Saves the config whenever the flow collector reports a status change.
    /// </summary>
    private void FlowCollector_StatusChanged(object sender, EventArgs e)
    {
        SaveConfigFile();
    }

    private void CreateAggregator()
    {
        // Aggregator2 gets FlowAggregator2; the standalone type, the file distributor and any
        // other value get FlowAggregator, each built with the storage and exit event the collector
        // was given.
        switch (m_CollectorConfig.AggregateType)
        {
            case FlowCollectorConfig.AggregatorTypeEnum.Aggregator2:
                m_Aggregator = new FlowAggregator2(flowStorage, m_evExit);
                break;
            case FlowCollectorConfig.AggregatorTypeEnum.StandaloneAggregator:
                m_Aggregator = new FlowAggregator(flowStorage, m_evExit);
                break;
            case FlowCollectorConfig.AggregatorTypeEnum.FileDistributor:
            default:
                m_Aggregator = new FlowAggregator(flowStorage, m_evExit);
                break;
        }

        m_Aggregator.SetConfig(m_CollectorConfig);
    }

    public void RunConsole()
    {
        // Runs start-up directly for console use with one empty argument; nothing here stops it
        // afterwards.
        this.OnStart(new string[] { string.Empty });
    }

    private void TimerWatchDog_Elapsed(object sender, ElapsedEventArgs e)
    {
        // Fires hourly on a thread-pool thread; only aggregator types other than standalone and
        // file distributor signal, and only once OnStart has created the handle, and any exception
        // is swallowed so the timer keeps running.
        if (m_CollectorConfig.AggregateType != FlowCollectorConfig.AggregatorTypeEnum.StandaloneAggregator
            && m_CollectorConfig.AggregateType != FlowCollectorConfig.AggregatorTypeEnum.FileDistributor)
        {
            try
            {
                if (m_AggregatorWatchDog != null)
                {
                    if (m_AggregatorWatchDog.Signal() != WaitHandleResponse.Succeded)
                    {
                        Logger.Error(AggregatorWatchDogEventWaitHandle.Format(StringCache.GetString(888324207)), EventLogEntryType.Error);
                        m_ExitTimer.Start();
                    }
                }
            }
            catch { }
        }
    }
}
