/*
 * Wraps the dispatcher of the thread that creates it and forwards synchronous and asynchronous
 * calls to it, silently dropping each call once that dispatcher has begun shutting down. A static
 * Instance is created lazily on first read and can be replaced through its setter, and the virtual
 * methods let a subclass stand in.
 */
using System;
using System.Windows.Threading;

namespace aaup_gui.Controls
{
	public class FXThreadDispatcher
	{
		private static FXThreadDispatcher dispatcher;
		private readonly Dispatcher uiThreadDispatcher;

		public FXThreadDispatcher()
		{
			// Captures whichever thread's dispatcher is current, so the first read of Instance
			// must happen on the UI thread or calls go to that other thread's dispatcher.
			this.uiThreadDispatcher = Dispatcher.CurrentDispatcher;
		}

		public virtual void BeginInvoke(DispatcherPriority priority, Delegate method)
		{
			if (!this.uiThreadDispatcher.HasShutdownStarted)
			{
				this.uiThreadDispatcher.BeginInvoke(priority, method);
			}
		}

		public virtual void BeginInvoke(DispatcherPriority priority, Delegate method, object arg)
		{
			if (!this.uiThreadDispatcher.HasShutdownStarted)
			{
				this.uiThreadDispatcher.BeginInvoke(priority, method, arg);
			}
		}

		public virtual void BeginInvoke(DispatcherPriority priority, Delegate method, object arg, params object[] args)
		{
			if (!this.uiThreadDispatcher.HasShutdownStarted)
			{
				this.uiThreadDispatcher.BeginInvoke(priority, method, arg, args);
			}
		}

		public virtual void Invoke(DispatcherPriority priority, Delegate method)
		{
			if (!this.uiThreadDispatcher.HasShutdownStarted)
			{
				this.uiThreadDispatcher.Invoke(priority, method);
			}
		}

		public virtual void Invoke(DispatcherPriority priority, Delegate method, object arg)
		{
			if (!this.uiThreadDispatcher.HasShutdownStarted)
			{
				// A null argument uses the overload without arguments instead of passing null as
				// the single argument.
				if (arg == null)
				{
					this.uiThreadDispatcher.Invoke(priority, method);
				}
				else
				{
					this.uiThreadDispatcher.Invoke(priority, method, arg);
				}
			}
		}

		public virtual void Invoke(DispatcherPriority priority, Delegate method, object arg, params object[] args)
		{
			if (!this.uiThreadDispatcher.HasShutdownStarted)
			{
				this.uiThreadDispatcher.Invoke(priority, method, arg, args);
			}
		}

		public static FXThreadDispatcher Instance
		{
			get
			{
				if (dispatcher == null)
				{
					InitializeInstance();
				}
				return dispatcher;
			}
			set
			{
				dispatcher = value;
			}
		}

		public static void InitializeInstance()
		{
			Instance = new FXThreadDispatcher();
		}
	}
}
