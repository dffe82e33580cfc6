using System;

/// <summary>Which kinds of messages the collector's text log keeps; status lines are always kept.</summary>
[Flags]
public enum LogLevels
{
    DEBUG = 1,
    Info = 2,
    Warning = 4,
    Error = 8,
    Exception = 16,
    All = DEBUG | Info | Warning | Error | Exception
}
