/*
 * Answers the app domain's ResourceResolve event with assemblies that are loaded on demand by
 * name. A table read from StringCache maps each requested name to a shared loader object. A
 * request is served only when code from this assembly is on the calling stack. Each named assembly
 * is loaded once and then reused.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Threading;

internal static class EmbeddedAssemblyResolver
{
    private static readonly Assembly _me = typeof(EmbeddedAssemblyResolver).Assembly;
    /// <summary>
    /// Stays null until the first request. It is then built once under a lock on _me and published
    /// whole, so readers never see a half-filled map.
    /// </summary>
    private static volatile Dictionary<string, LazyAssembly> _map;

    internal static void RegisterResolver()
    {
        AppDomain.CurrentDomain.ResourceResolve += new ResolveEventHandler(EmbeddedAssemblyResolver.OnRefAssemblyResolve);
    }

    private static Assembly OnRefAssemblyResolve(object sender, ResolveEventArgs args)
    {
        InitializeRefAssemblyMap();
        LazyAssembly lazyAssembly;
        // The lookup is ordinal and exact, so a name that differs in case or in any detail misses,
        // and null reports no match.
        if (!_map.TryGetValue(args.Name, out lazyAssembly))
        {
            return null;
        }
        return (IsRefAssemblyRequest() ? lazyAssembly.GetAssembly() : null);
    }

    private static void InitializeRefAssemblyMap()
    {
        if (_map == null)
        {
            lock (_me)
            {
                if (_map == null)
                {
                    // Entries are separated by ':' and fields within an entry by '|'. The first
                    // field is the name passed to Assembly.Load, and each later field is a request
                    // name mapped to it; an entry 'A|b|c' maps both b and c to one loader for A.
                    string[] entries = StringCache.GetString(888324647).Split(new char[] { ':' });
                    Dictionary<string, LazyAssembly> map = new Dictionary<string, LazyAssembly>(5, StringComparer.Ordinal);
                    for (int i = 0; i != entries.Length; i++)
                    {
                        string[] parts = entries[i].Split(new char[] { '|' });
                        LazyAssembly lazyAssembly = new LazyAssembly(parts[0]);
                        for (int j = 1; j != parts.Length; j++)
                        {
                            // A request name that appears twice in the table makes Add throw. _map
                            // then stays null, so the next request tries to build it again.
                            map.Add(parts[j], lazyAssembly);
                        }
                    }
                    _map = map;
                }
            }
        }
    }

    private static bool IsRefAssemblyRequest()
    {
        try
        {
            StackFrame[] frames = new StackTrace().GetFrames();
            // Starts at 2 to skip this method and OnRefAssemblyResolve, so only callers above the
            // resolver count.
            for (int i = 2; i < frames.Length; i++)
            {
                if ((object) frames[i].GetMethod().Module.Assembly == (object) _me)
                {
                    return true;
                }
            }
            return false;
        }
        catch
        {
            // If the stack cannot be read, the request is treated as coming from this assembly.
            return true;
        }
    }

    private sealed class LazyAssembly
    {
        private readonly string _resourceName;
        private volatile Assembly _value;

        internal LazyAssembly(string resourceName)
        {
            this._resourceName = resourceName;
        }

        internal Assembly GetAssembly()
        {
            if (this._value == null)
            {
                object obj2 = this;
                Monitor.Enter(obj2);
                try
                {
                    if (this._value == null)
                    {
                        // If Load throws, _value stays null and the exception leaves the method,
                        // so a later call tries the load again.
                        this._value = Assembly.Load(this._resourceName);
                    }
                }
                finally
                {
                    Monitor.Exit(obj2);
                }
            }
            return this._value;
        }
    }
}
