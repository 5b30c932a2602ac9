/*
 * Represents one message-dialog button, carrying its label, automation id, default and cancel
 * flags and the MessageChoice it stands for. On execution it hands itself to the supplied handler,
 * so the handler can read Result.
 */
using System;
using System.Windows.Input;

namespace aaup_gui.Commands
{
	public class ChoiceCommand : ICommand
	{
		private readonly string automationId;
		private readonly ButtonCommandHandler commandHandler;
		private readonly bool isCancel;
		private readonly bool isDefault;
		private readonly string label;
		private readonly MessageChoice result;

		public event EventHandler CanExecuteChanged;

		public ChoiceCommand(ButtonCommandHandler commandHandler, bool isDefault, bool isCancel, string label, string automationId, MessageChoice result)
		{
			this.commandHandler = commandHandler;
			this.isDefault = isDefault;
			this.isCancel = isCancel;
			this.label = label;
			this.automationId = automationId;
			this.result = result;
		}

		public bool CanExecute(object parameter)
		{
			// Always executable, so the bound button is never disabled by this command.
			return true;
		}

		public void Execute(object parameter)
		{
			this.commandHandler(this);
		}

		public string AutomationId
		{
			get
			{
				return this.automationId;
			}
		}

		public bool IsCancel
		{
			get
			{
				return this.isCancel;
			}
		}

		public bool IsDefault
		{
			get
			{
				return this.isDefault;
			}
		}

		public string Label
		{
			get
			{
				return this.label;
			}
		}

		public MessageChoice Result
		{
			get
			{
				return this.result;
			}
		}
	}
}
