/*
 * Writes timestamped lines to one log file, dropping any whose level flag is not in the LogLevels
 * mask set by Configure. Each logging method passes Write a level flag and a kind label; Status
 * passes level 0, so the mask never drops it. Configure must run first, because Write discards
 * messages while no path is set. One static lock covers configuration and every append, so lines
 * from different threads are written one at a time.
 */
using System;
using System.Diagnostics;
using System.IO;

/// <summary>
/// The collector's text log: one file "&lt;name&gt;.log" in the folder that Configure names, a line per
/// message, kept by level. Status lines are always kept.
/// </summary>
public sealed class Logger
{
    private static readonly object sync = new object();
    private static string path;
    /// <summary>
    /// Until Configure runs, every level passes the mask.
    /// </summary>
    private static LogLevels levels = LogLevels.All;

    public static void Configure(string folder, string name, LogLevels logLevels)
    {
        lock (sync)
        {
            if (!Directory.Exists(folder))
                Directory.CreateDirectory(folder);
            path = Path.Combine(folder, name + ".log");
            levels = logLevels;
        }
    }

    public static void Debug(string format, params object[] args) => Write(LogLevels.DEBUG, "DEBUG", format, args);
    public static void Debug<T>(string format, params T[] args) => Write(LogLevels.DEBUG, "DEBUG", format, Box(args));
    public static void Info(string format, params object[] args) => Write(LogLevels.Info, "INFO", format, args);
    public static void Status(string format, params object[] args) => Write(0, "STATUS", format, args);
    public static void Status<T>(string format, params T[] args) => Write(0, "STATUS", format, Box(args));
    public static void Warning(string format, params object[] args) => Write(LogLevels.Warning, "WARNING", format, args);
    public static void Error(string message) => Write(LogLevels.Error, "ERROR", message, null);
    /// <summary>
    /// The kind is the entry type's name in capitals, so Warning gives "WARNING", but the mask
    /// still tests the Error flag.
    /// </summary>
    public static void Error(string message, EventLogEntryType type) => Write(LogLevels.Error, type.ToString().ToUpperInvariant(), message, null);
    public static void CriticalError(string format, params object[] args) => Write(LogLevels.Error, "CRITICAL", format, args);
    public static void CriticalError<T>(string format, params T[] args) => Write(LogLevels.Error, "CRITICAL", format, Box(args));
    /// <summary>
    /// With no message the text starts empty and has no "{", so the exception is appended after a
    /// single space.
    /// </summary>
    public static void Exception(Exception ex) => Write(LogLevels.Exception, "EXCEPTION", null, new object[] { ex });
    public static void Exception(string message, Exception ex) => Write(LogLevels.Exception, "EXCEPTION", message, new object[] { ex });

    /// <summary>
    /// Turns a generic array into object items so string.Format and string.Join see each argument
    /// separately.
    /// </summary>
    private static object[] Box<T>(T[] args) => Array.ConvertAll(args, a => (object)a);

    /// <summary>A format without placeholders (or a hidden one that is missing) gets its arguments appended.</summary>
    private static void Write(LogLevels level, string kind, string format, object[] args)
    {
        // Level 0 skips the mask test.
        if (level != 0 && (levels & level) == 0)
            return;
        string text = format ?? string.Empty;
        if (args != null && args.Length > 0)
            text = text.Contains("{") ? string.Format(text, args) : text + " " + string.Join(" ", args);
        lock (sync)
        {
            // Messages logged before Configure are lost.
            if (path == null)
                return;
            try
            {
                // The stamp is local time to the millisecond, followed by the kind label and the
                // text.
                File.AppendAllText(path, string.Format("{0:yyyy-MM-dd HH:mm:ss.fff} {1} {2}{3}", DateTime.Now, kind, text, Environment.NewLine));
            }
            catch (IOException)
            {
            }
        }
    }
}
