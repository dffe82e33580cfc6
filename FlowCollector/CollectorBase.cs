/*
 * Abstract base for collectors: subclasses supply Start, Stop and IsRunning, while the base holds
 * a configuration and a logger through plain getters and setters. Two handler lists, one for
 * change notifications and one of EventHandler type for status, are updated without locks by
 * compare-exchange loops, so subscribers can be added and removed from any thread. RaiseChanged
 * calls the change handlers with the base as sender and an empty message.
 */
using System;
using System.Threading;
using IPCollector;

public abstract class CollectorBase
{
	private ChangedHandler changed;

	private EventHandler statusChanged;

	private IPCollector.FlowCollectorConfig config;

	private Logger logger;

	protected CollectorBase(FlowsStorage storage, ManualResetEvent stopEvent)
	{
	}

	public abstract bool Start();

	public abstract bool Stop();

	public abstract bool IsRunning();

	public virtual IPCollector.FlowCollectorConfig GetConfig()
	{
		return this.config;
	}

	public virtual void SetConfig(IPCollector.FlowCollectorConfig config)
	{
		this.config = config;
	}

	public Logger GetLogger()
	{
		return this.logger;
	}

	public void SetLogger(Logger logger)
	{
		this.logger = logger;
	}

	/// <summary>
	/// Reads the field once, so a concurrent removal cannot leave a null to call.
	/// </summary>
	public void RaiseChanged()
	{
		ChangedHandler handler = this.changed;
		if (handler != null)
		{
			handler(this, new MessageEventArgs(""));
		}
	}

	public void AddChangedHandler(ChangedHandler handler)
	{
		ChangedHandler current = this.changed;
		ChangedHandler expected;
		do
		{
			expected = current;
			ChangedHandler combined = (ChangedHandler)Delegate.Combine(expected, handler);
			// CompareExchange stores combined only if the field still holds expected, and it
			// returns the value it found. If another thread changed the list meanwhile, the loop
			// retries on that newer list, so neither addition is lost.
			current = Interlocked.CompareExchange(ref this.changed, combined, expected);
		}
		while (current != expected);
	}

	public void RemoveChangedHandler(ChangedHandler handler)
	{
		ChangedHandler current = this.changed;
		ChangedHandler expected;
		do
		{
			expected = current;
			// Removing a handler that is absent returns the list unchanged, and removing the last
			// one leaves null, which RaiseChanged checks for.
			ChangedHandler reduced = (ChangedHandler)Delegate.Remove(expected, handler);
			current = Interlocked.CompareExchange(ref this.changed, reduced, expected);
		}
		while (current != expected);
	}

	public void AddStatusHandler(EventHandler handler)
	{
		EventHandler current = this.statusChanged;
		EventHandler expected;
		do
		{
			expected = current;
			EventHandler combined = (EventHandler)Delegate.Combine(expected, handler);
			current = Interlocked.CompareExchange(ref this.statusChanged, combined, expected);
		}
		while (current != expected);
	}

	public void RemoveStatusHandler(EventHandler handler)
	{
		EventHandler current = this.statusChanged;
		EventHandler expected;
		do
		{
			expected = current;
			EventHandler reduced = (EventHandler)Delegate.Remove(expected, handler);
			current = Interlocked.CompareExchange(ref this.statusChanged, reduced, expected);
		}
		while (current != expected);
	}

	public delegate void ChangedHandler(object sender, MessageEventArgs e);
}
