/*
 * Builds a themed message dialog from an FXDialog loaded out of embedded XAML, binds it to this
 * object through DataContext, and turns a MessageChoice combination into button commands. Each
 * closing button routes to CloseCommand, which stores that button's MessageChoice as Result and
 * closes the window. The Help button opens a nested OK-only message instead. The static Show
 * blocks and returns Result, while the instance Show is modeless, so Result must be read after the
 * window closes.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Input;
using aaup_gui.Commands;
using aaup_gui.ResourceManager;
using aaup_gui.Properties;

namespace aaup_gui.Controls
{
    public class FXMessageWindow
    {
        private readonly FXDialog window;
        private IResourceManager _resources;

        public event EventHandler Closed;

        internal FXMessageWindow(Window parent, MessageIcon icon, string title, string content, MessageChoice choices, string help, bool enableDontAsk)
        {
            // Yes and OK may not be combined, and Help cannot be the only choice, as a Help-only
            // dialog would have no button that closes it.
            if (IsSet(choices, MessageChoice.OK | MessageChoice.Yes) || (choices == MessageChoice.Help))
            {
                throw new ArgumentException();
            }
            // The path goes through FXResourceManager.LoadObject with this class's assembly, and
            // the XAML root must be an FXDialog or the cast throws.
            this.window = (FXDialog)Manager.GetElement(this, @"Controls\FXMessageWindow.xaml");
            window.Owner = parent;
            window.DataContext = this;
            this.Icon = icon;
            this.Title = title;
            this.Content = content;
            this.Choices = new List<ICommand>();
            this.EnableDontAskAgain = enableDontAsk;
            if (!string.IsNullOrEmpty(help))
            {
                this.HelpMessage = help;
            }
            if (IsSet(choices, MessageChoice.Yes))
            {
                // Buttons are added in the order Yes, No, OK, Cancel, Help. For Yes|No|Cancel, Yes
                // is the default and Cancel the cancel button; for Yes|No, No also becomes the
                // cancel button.
                this.Choices.Add(new ChoiceCommand(new ButtonCommandHandler(this.CloseCommand), true, false, StringsTable.MessageWindowYesLabel, "Yes", MessageChoice.Yes));
            }
            if (IsSet(choices, MessageChoice.No))
            {
                this.Choices.Add(new ChoiceCommand(new ButtonCommandHandler(this.CloseCommand), false, !IsSet(choices, MessageChoice.Cancel), StringsTable.MessageWindowNoLabel, "No", MessageChoice.No));
            }
            if (IsSet(choices, MessageChoice.OK))
            {
                // With OK alone, the OK button is flagged as both default and cancel.
                this.Choices.Add(new ChoiceCommand(new ButtonCommandHandler(this.CloseCommand), true, !IsSet(choices, MessageChoice.Cancel), StringsTable.MessageWindowOKLabel, "OK", MessageChoice.OK));
            }
            if (IsSet(choices, MessageChoice.Cancel))
            {
                // Cancel is the default button only when it is the sole choice.
                this.Choices.Add(new ChoiceCommand(new ButtonCommandHandler(this.CloseCommand), choices == MessageChoice.Cancel, true, StringsTable.MessageWindowCancelLabel, "Cancel", MessageChoice.Cancel));
            }
            if (IsSet(choices, MessageChoice.Help))
            {
                this.Choices.Add(new ChoiceCommand(new ButtonCommandHandler(this.HelpCommand), choices == MessageChoice.Help, false, StringsTable.MessageWindowHelpLabel, "Help", MessageChoice.Help));
            }
            // Stays None if the dialog closes without a button press, for example through the
            // title bar.
            this.Result = MessageChoice.None;
        }

        public void ShowDialog()
        {
            this.window.ShowDialog();
        }

        internal static MessageChoice Show(Window parent, MessageIcon icon, string title, string content, MessageChoice choices, string help, bool enableDontAsk)
        {
            FXMessageWindow window = new FXMessageWindow(parent, icon, title, content, choices, help, enableDontAsk);
            window.ShowDialog();
            return window.Result;
        }

        public void Show()
        {
            this.window.Show();
        }

        private static bool IsSet(MessageChoice choices, MessageChoice bits)
        {
            // Every bit of the mask must be present, so OK | Yes requires both.
            return ((choices & bits) == bits);
        }

        private void HelpCommand(object target)
        {
            // Shows the help modally over this dialog, which stays open afterwards.
            Show(this.window, MessageIcon.None, this.Title, this.HelpMessage, MessageChoice.OK, null, false);
        }

        private void CloseCommand(object target)
        {
            ChoiceCommand command = target as ChoiceCommand;
            if (command != null)
            {
                this.Close(command.Result);
            }
        }

        public void Close(MessageChoice closeResult)
        {
            this.Result = closeResult;
            this.window.Close();
        }

        public ICollection<ICommand> Choices { get; private set; }

        public string Content { get; private set; }

        public bool DontAskAgain { get; set; }

        public bool EnableDontAskAgain { get; set; }

        public string HelpMessage { get; private set; }

        public MessageIcon Icon { get; private set; }

        public MessageChoice Result { get; private set; }
       
        public string Title { get; private set; }

        public bool ShowIcon
        {
            get
            {
                return (this.Icon != MessageIcon.None);
            }
        }

        public IResourceManager Manager
        {
            get
            {
                if (_resources == null)
                {
                    _resources = new FXResourceManager();
                }
                return _resources;
            }
        }
    }
}
