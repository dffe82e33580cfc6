// Stand-in for the Windows service control manager's command line, sc.exe: create, delete, start,
// stop, pause, continue, query, qc and control. Keeps its own table of services under
// $SC_STUB_HOME (default ~/.sc-stub) and runs each service with mono-service; a custom control
// code (128-255) is written as a line to the named pipe that the service's process listens on.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Pipes;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

internal static class Sc
{
    private sealed class Service
    {
        public string Name, BinPath, DisplayName, Account = "LocalSystem";
        public int StartType = 3;
    }

    private static readonly string[] StartNames = { "boot", "system", "auto", "demand", "disabled" };
    private static readonly string[] StartTypes = { "BOOT_START", "SYSTEM_START", "AUTO_START", "DEMAND_START", "DISABLED" };
    private static readonly string[] StateNames = { "", "STOPPED", "START_PENDING", "STOP_PENDING", "RUNNING", "", "", "PAUSED" };
    private static readonly string Home = Environment.GetEnvironmentVariable("SC_STUB_HOME")
        ?? Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), ".sc-stub");
    private static readonly string Table = Path.Combine(Home, "services.txt");

    [DllImport("libc", SetLastError = true)]
    private static extern int kill(int pid, int signal);

    [DllImport("libc", SetLastError = true)]
    private static extern IntPtr readlink(string path, byte[] buffer, IntPtr size);

    private static int Main(string[] args)
    {
        // With fewer than two arguments every command, query included, gets the usage text here,
        // whereas sc.exe run as "sc query" with no service name lists the installed services.
        string command = args.Length < 2 ? "" : args[0].ToLowerInvariant();
        if (Array.IndexOf(new[] { "create", "delete", "start", "stop", "pause", "continue", "query", "qc", "control" }, command) < 0)
        {
            Console.WriteLine("DESCRIPTION:\n        SC is a command line program used for communicating with the\n        Service Control Manager and services.\nUSAGE:\n        sc <command> [service name] <option1> <option2>...\n" +
                "        commands: create delete start stop pause continue query qc control");
            return 1639;
        }
        Directory.CreateDirectory(Home);
        List<Service> services = Load();
        Service service = services.FirstOrDefault(s => string.Equals(s.Name, args[1], StringComparison.OrdinalIgnoreCase));
        if (command == "create")
            return Create(services, service, args);
        if (service == null)
            return Fail("OpenService", 1060, "The specified service does not exist as an installed service.");
        switch (command)
        {
            case "delete":
                // A running service is stopped and then removed at once here, whereas sc.exe only
                // marks a running service for deletion and removes it when it stops.
                if (Pid(service) > 0) Stop(service);
                services.Remove(service);
                Save(services);
                Console.WriteLine("[SC] DeleteService SUCCESS");
                return 0;
            case "start": return Start(service);
            case "stop": return Control(service, "stop");
            case "pause": return Control(service, "pause");
            case "continue": return Control(service, "continue");
            case "query": PrintState(service, 0); return 0;
            case "qc": PrintConfig(service); return 0;
            default: return Control(service, args.Length > 2 ? args[2] : "");
        }
    }

    private static int Fail(string operation, int code, string message)
    {
        Console.WriteLine("[SC] {0} FAILED {1}:\n\n{2}\n", operation, code, message);
        return code;
    }

    // Options come as Windows sc takes them: "binPath= value"; "binPath=value" is taken too.
    private static int Create(List<Service> services, Service existing, string[] args)
    {
        if (existing != null) return Fail("CreateService", 1073, "The specified service already exists.");
        var service = new Service { Name = args[1], DisplayName = args[1] };
        for (int i = 2; i < args.Length; i++)
        {
            int eq = args[i].IndexOf('=');
            if (eq < 1) return Fail("CreateService", 87, "The parameter is incorrect.");
            string key = args[i].Substring(0, eq).ToLowerInvariant();
            string value = eq < args[i].Length - 1 ? args[i].Substring(eq + 1) : (++i < args.Length ? args[i] : "");
            switch (key)
            {
                case "binpath": service.BinPath = value; break;
                case "displayname": service.DisplayName = value; break;
                case "obj": service.Account = value; break;
                case "password": break; // services run as this user; the password is not kept
                case "start":
                    service.StartType = Array.IndexOf(StartNames, value.ToLowerInvariant());
                    if (service.StartType < 0) return Fail("CreateService", 87, "The parameter is incorrect.");
                    break;
                // Only binPath, DisplayName, obj, password and start are taken here, and anything
                // else fails with 87, whereas sc.exe create also accepts options such as type=,
                // error=, group= and depend=.
                default: return Fail("CreateService", 87, "The parameter is incorrect.");
            }
        }
        if (string.IsNullOrWhiteSpace(service.BinPath)) return Fail("CreateService", 87, "The parameter is incorrect.");
        services.Add(service);
        Save(services);
        Console.WriteLine("[SC] CreateService SUCCESS");
        return 0;
    }

    private static int Start(Service service)
    {
        if (service.StartType == 4)
            return Fail("StartService", 1058, "The service cannot be started, either because it is disabled or because it has no enabled devices associated with it.");
        if (Pid(service) > 0) return Fail("StartService", 1056, "An instance of the service is already running.");
        File.Delete(Mark(service));
        File.Delete(Lock(service));
        // binPath is "<exe> <args>", the exe quoted where it holds spaces.
        List<string> words = SplitCommandLine(service.BinPath);
        if (words.Count == 0 || !File.Exists(words[0])) return Fail("StartService", 2, "The system cannot find the file specified.");
        string monoService = Path.Combine(Path.GetDirectoryName(typeof(object).Assembly.Location), "mono-service.exe");
        var argv = new List<string> { Path.ChangeExtension(Lock(service), ".log"), "mono", monoService,
            "-l:" + Lock(service), "-d:" + Path.GetDirectoryName(Path.GetFullPath(words[0])) };
        argv.AddRange(words);
        // Detached from this process: own session, output to the service's log beside its lock file.
        var psi = new ProcessStartInfo("/bin/sh", "-c 'setsid \"$@\" </dev/null >>\"$0\" 2>&1 & echo $!' " + string.Join(" ", argv.Select(Quote)))
        { UseShellExecute = false, RedirectStandardOutput = true };
        int child;
        using (Process sh = Process.Start(psi))
        {
            int.TryParse(sh.StandardOutput.ReadToEnd().Trim(), out child);
            sh.WaitForExit();
        }
        // Waits up to 30 s (300 × 100 ms) for RUNNING before printing, whereas sc.exe returns once
        // the start request is accepted and often shows START_PENDING.
        for (int i = 0; i < 300 && Alive(child) && State(service) != 4; i++) Thread.Sleep(100);
        if (!Alive(child)) return Fail("StartService", 1067, "The process terminated unexpectedly.");
        PrintState(service, child);
        return 0;
    }

    // stop, pause and continue as mono-service takes them (SIGTERM, SIGUSR1, SIGUSR2); a custom
    // code from 128 to 255 as a line to the service's named pipe.
    private static int Control(Service service, string code)
    {
        int state = State(service), value = 0;
        // Named controls other than stop, pause and continue, such as paramchange, are refused
        // with 87 here, though sc.exe control takes them.
        if (code != "stop" && code != "pause" && code != "continue" && (!int.TryParse(code, out value) || value < 128 || value > 255))
            return Fail("ControlService", 87, "The parameter is incorrect.");
        if (state == 1) return Fail("ControlService", 1062, "The service has not been started.");
        if (state != 4 && state != 7) return Fail("ControlService", 1061, "The service cannot accept control messages at this time.");
        if (code == "stop") Stop(service);
        else if (code == "pause" || code == "continue")
        {
            kill(Pid(service), code == "pause" ? 10 : 12);
            File.WriteAllText(Mark(service), code == "pause" ? "7" : "4");
        }
        else
        {
            // The service's pipe, listened on by its process (5 s, as it may be between two listens).
            var clock = Stopwatch.StartNew();
            string pipeName = null;
            while ((pipeName = PipeOf(Pid(service))) == null && clock.ElapsedMilliseconds < 5000) Thread.Sleep(100);
            try
            {
                using (var pipe = new NamedPipeClientStream(".", pipeName, PipeDirection.Out))
                {
                    pipe.Connect(Math.Max(100, 5000 - (int)clock.ElapsedMilliseconds));
                    using (var writer = new StreamWriter(pipe)) writer.WriteLine(value);
                }
            }
            catch (Exception)
            {
                return Fail("ControlService", 1061, "The service cannot accept control messages at this time.");
            }
        }
        PrintState(service, 0);
        return 0;
    }

    private static void Stop(Service service)
    {
        int pid = Pid(service);
        File.WriteAllText(Mark(service), "3");
        kill(pid, 15);
        // A stop waits here up to 30 s for the process to exit, whereas sc.exe stop returns at
        // once and usually shows STOP_PENDING.
        for (int i = 0; i < 300 && Alive(pid); i++) Thread.Sleep(100);
        if (Alive(pid)) return;
        File.Delete(Lock(service));
        File.Delete(Mark(service));
    }

    // The Windows state: 1 stopped; 2 start pending until mono-service takes its signals, which it
    // does once OnStart is done; then 4 running, or 7 paused or 3 stop pending as marked.
    private static int State(Service service)
    {
        int pid = Pid(service);
        if (pid == 0) return 1;
        string caught = File.ReadAllLines("/proc/" + pid + "/status").First(l => l.StartsWith("SigCgt:")).Substring(7).Trim();
        if ((Convert.ToUInt64(caught, 16) & (1UL << 9)) == 0) return 2;
        return File.Exists(Mark(service)) ? int.Parse(File.ReadAllText(Mark(service))) : 4;
    }

    private static void PrintState(Service service, int pid)
    {
        int state = State(service);
        bool running = state == 4 || state == 7;
        Console.WriteLine();
        Console.WriteLine("SERVICE_NAME: " + service.Name);
        Console.WriteLine("        TYPE               : 10  WIN32_OWN_PROCESS");
        Console.WriteLine("        STATE              : " + state + "  " + StateNames[state]);
        // The accepted-controls line follows only from the state, and the exit codes below are
        // fixed at 0, whereas sc.exe prints the controls the service declares and its recorded
        // exit codes.
        Console.WriteLine("                                (" + (running ? "STOPPABLE, PAUSABLE, ACCEPTS_SHUTDOWN" : "NOT_STOPPABLE, NOT_PAUSABLE, IGNORES_SHUTDOWN") + ")");
        Console.WriteLine("        WIN32_EXIT_CODE    : 0  (0x0)");
        Console.WriteLine("        SERVICE_EXIT_CODE  : 0  (0x0)");
        Console.WriteLine("        CHECKPOINT         : 0x0");
        Console.WriteLine("        WAIT_HINT          : 0x0");
        if (pid > 0)
        {
            Console.WriteLine("        PID                : " + pid);
            Console.WriteLine("        FLAGS              :");
        }
    }

    private static void PrintConfig(Service service)
    {
        Console.WriteLine("[SC] QueryServiceConfig SUCCESS\n");
        Console.WriteLine("SERVICE_NAME: " + service.Name);
        Console.WriteLine("        TYPE               : 10  WIN32_OWN_PROCESS");
        Console.WriteLine("        START_TYPE         : {0}   {1}", service.StartType, StartTypes[service.StartType]);
        Console.WriteLine("        ERROR_CONTROL      : 1   NORMAL");
        Console.WriteLine("        BINARY_PATH_NAME   : " + service.BinPath);
        Console.WriteLine("        LOAD_ORDER_GROUP   :");
        Console.WriteLine("        TAG                : 0");
        Console.WriteLine("        DISPLAY_NAME       : " + service.DisplayName);
        Console.WriteLine("        DEPENDENCIES       :");
        Console.WriteLine("        SERVICE_START_NAME : " + service.Account);
    }

    // On Mono a named pipe server is a Unix socket listening at <temp>/CoreFxPipe_<name>: the one
    // that the process holds open gives the pipe, named by its full path.
    private static string PipeOf(int pid)
    {
        var inodes = new HashSet<string>();
        var buffer = new byte[256];
        foreach (string fd in Directory.GetFileSystemEntries("/proc/" + pid + "/fd"))
        {
            int length = (int)readlink(fd, buffer, (IntPtr)buffer.Length);
            string target = length > 0 ? Encoding.ASCII.GetString(buffer, 0, length) : "";
            if (target.StartsWith("socket:[")) inodes.Add(target.Substring(8).TrimEnd(']'));
        }
        return File.ReadAllLines("/proc/net/unix").Skip(1).Select(l => l.Split(new[] { ' ' }, 8, StringSplitOptions.RemoveEmptyEntries))
            .Where(f => f.Length == 8 && f[3] == "00010000" && inodes.Contains(f[6]) && Path.GetFileName(f[7].Trim()).StartsWith("CoreFxPipe_"))
            .Select(f => f[7].Trim()).FirstOrDefault();
    }

    private static string Mark(Service service) => Path.ChangeExtension(Lock(service), ".state");

    private static string Lock(Service service) => Path.Combine(Home, service.Name.ToLowerInvariant() + ".lock");

    // The pid in the service's lock file while that mono-service process lives, else 0.
    private static int Pid(Service service)
    {
        try
        {
            int pid = int.Parse(File.ReadAllText(Lock(service)).Trim());
            return Alive(pid) && File.ReadAllText("/proc/" + pid + "/cmdline").Contains("mono-service") ? pid : 0;
        }
        catch (Exception) { return 0; }
    }

    private static bool Alive(int pid) => pid > 0 && Directory.Exists("/proc/" + pid);

    // Splits a Windows command line: blanks separate words, double quotes group them.
    private static List<string> SplitCommandLine(string line)
    {
        var words = new List<string>();
        string word = null;
        bool quoted = false;
        foreach (char c in line)
        {
            if (c == '"') { quoted = !quoted; word = word ?? ""; }
            else if (char.IsWhiteSpace(c) && !quoted) { if (word != null) words.Add(word); word = null; }
            else word += c;
        }
        if (word != null) words.Add(word);
        return words;
    }

    private static string Quote(string word) => "'" + word.Replace("'", "'\"'\"'") + "'";

    private static List<Service> Load() =>
        !File.Exists(Table) ? new List<Service>() : File.ReadAllLines(Table).Where(l => l.Length > 0).Select(l => l.Split('\t')).Select(f =>
            new Service { Name = f[0], StartType = int.Parse(f[1]), Account = f[2], DisplayName = f[3], BinPath = f[4] }).ToList();

    private static void Save(List<Service> services) =>
        File.WriteAllLines(Table, services.Select(s => string.Join("\t", s.Name, s.StartType, s.Account, s.DisplayName, s.BinPath)));
}
