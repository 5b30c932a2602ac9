/*
 * Adapts a parameterless handler to ICommand with an IsEnabled switch that command sources read
 * through CanExecute.
 */
using System;
using System.Windows.Input;

namespace aaup_gui.Commands
{
	public sealed class DelegateCommand : ICommand
	{
		private readonly SimpleEventHandler handler;
		private bool isEnabled;

		public event EventHandler CanExecuteChanged;

		public DelegateCommand(SimpleEventHandler eventHandler)
		{
			this.isEnabled = true;
			this.handler = eventHandler;
		}

		private void OnCanExecuteChanged()
		{
			if (this.CanExecuteChanged != null) {
                this.CanExecuteChanged(this, EventArgs.Empty);
            }
		}

		public bool CanExecute(object arg)
		{
			return this.IsEnabled;
		}

		public void Execute(object arg)
		{
			// Runs the handler regardless of IsEnabled and ignores the argument.
			this.handler();
		}

		public bool IsEnabled
		{
			get
			{
				return this.isEnabled;
			}
			set
			{
				// Raises CanExecuteChanged on every set, even when the value is unchanged, so
				// bound controls requery.
				this.isEnabled = value;
				this.OnCanExecuteChanged();
			}
		}
	}
}
