using System;
using System.Threading;
using System.Timers;

/// <summary>
/// Ends the process with exit code 0 after a random delay.
/// </summary>
internal sealed class ExitTimer : IDisposable
{
    private System.Timers.Timer timer = null;

    public void Start()
    {
        var rand = new Random();
        // The delay is between 1 and 4999 ms, as a 0 ms interval makes the Timer constructor
        // throw. The timer auto-resets, but the first tick already ends the process.
        timer = new System.Timers.Timer(rand.Next(1, 5000));
        timer.Elapsed += new ElapsedEventHandler(OnElapsed);
        timer.Start();

    }

    private void OnElapsed(object source, ElapsedEventArgs e)
    {
        Environment.Exit(0);
    }
    public void Dispose()
    {
        if (timer != null)
        {
            timer.Dispose();
        }
    }
}
