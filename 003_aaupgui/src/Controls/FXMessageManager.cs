/*
 * Shows a message box and returns the user's answer as a MessageBoxResult. Every shorter Show
 * overload fills in defaults and forwards to the six-argument overload: the caption comes from
 * StringsTable.DefaultMessageBoxCaption, the buttons default to OK, the icon to None, help to null
 * and the don't-ask option to false. That overload picks one of two paths. It either calls the
 * Win32 MessageBox through the nested FXNativeMessageBox, or it converts the WPF enums to
 * MessageChoice and MessageIcon, shows an FXMessageWindow over the active modal window and
 * converts the answer back. ShouldUseNativeMessageBox, which only code inside the assembly can
 * set, decides the path on each call.
 */
using System;
using System.Windows;
using aaup_gui.Properties;

namespace aaup_gui.Controls
{
    public class FXMessageManager
    {
        public MessageBoxResult Show(string message)
        {
            return Show(message, StringsTable.DefaultMessageBoxCaption);
        }

        public MessageBoxResult Show(string message, string caption)
        {
            return Show(message, caption, MessageBoxButton.OK);
        }

        public MessageBoxResult Show(string message, string caption, MessageBoxButton button)
        {
            return Show(message, caption, button, MessageBoxImage.None);
        }

        public MessageBoxResult Show(string message, string caption, MessageBoxButton button, MessageBoxImage image, bool enableDontAsk)
        {
            return Show(message, caption, button, image, null, enableDontAsk);
        }

        public MessageBoxResult Show(string message, string caption, MessageBoxButton button, MessageBoxImage image)
        {
            return Show(message, caption, button, image, null, false);
        }

        public MessageBoxResult Show(string message, string caption, MessageBoxButton button, MessageBoxImage image, string help, bool enableDontAsk)
        {
            // The active modal window is looked up only for the themed path, because the native
            // box is shown with no owner.
            Window activeWindow = this.ShouldUseNativeMessageBox ? null : FXDialog.ActiveModalWindow;

            // The native path takes only message, caption, button and image, so help and
            // enableDontAsk have no effect here.
            if (this.ShouldUseNativeMessageBox)
            {
                return FXNativeMessageBox.Show(message, caption, button, image);
            }

            // map the MessageBoxButton and MessageBoxImage to the correct member of
            // the enumerations MessageChoice and MessageIcon
            MessageChoice messageChoice;
            MessageIcon messageIcon;

            // MessageChoice is a flags enum, so a multi-button set is the OR of its members. For
            // example, YesNo becomes Yes | No, which is 4 | 8 = 12.
            switch (button)
            {
                case MessageBoxButton.OK:
                    messageChoice = MessageChoice.OK;
                    break;
                case MessageBoxButton.OKCancel:
                    messageChoice = MessageChoice.OK | MessageChoice.Cancel;
                    break;
                case MessageBoxButton.YesNoCancel:
                    messageChoice = MessageChoice.Yes | MessageChoice.No | MessageChoice.Cancel;
                    break;
                case MessageBoxButton.YesNo:
                    messageChoice = MessageChoice.Yes | MessageChoice.No;
                    break;
                default:
                    messageChoice = MessageChoice.None;
                    break;
            }

            // Any value other than the four handled here falls to MessageIcon.None, so no icon is
            // shown.
            switch (image)
            {
                case MessageBoxImage.Warning:
                    messageIcon = MessageIcon.Warning;
                    break;
                case MessageBoxImage.Information:
                    messageIcon = MessageIcon.Information;
                    break;
                case MessageBoxImage.Error:
                    messageIcon = MessageIcon.Error;
                    break;
                case MessageBoxImage.Question:
                    messageIcon = MessageIcon.Question;
                    break;
                default:
                    messageIcon = MessageIcon.None;
                    break;
            }

            MessageChoice result = FXMessageWindow.Show(activeWindow, messageIcon, caption, message, messageChoice, help, enableDontAsk);

            // Only a single-flag answer maps to a button result. Help, None or any combined value
            // gives MessageBoxResult.None.
            switch (result)
            {
                case MessageChoice.OK:
                    return MessageBoxResult.OK;
                case MessageChoice.Cancel:
                    return MessageBoxResult.Cancel;
                case MessageChoice.Yes:
                    return MessageBoxResult.Yes;
                case MessageChoice.No:
                    return MessageBoxResult.No;
                default:
                    return MessageBoxResult.None;
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether native MessageBox should be used.
        /// </summary>
        /// <value>
        /// <c>true</c> if native MessageBox should be used; otherwise, <c>false</c>.
        /// </value>
        public bool ShouldUseNativeMessageBox { get; internal set; }

        /// <summary>
        /// A helper class to output a native message box window natively
        /// </summary>
        private class FXNativeMessageBox
        {
            /// <summary>
            /// Builds the Win32 MessageBox type word by OR-ing at most one button flag and one icon
            /// flag. OK adds nothing because MB_OK is zero in Win32, so OK with no icon leaves type
            /// at 0.
            /// </summary>
            public static MessageBoxResult Show(string message, string caption, MessageBoxButton button, MessageBoxImage image)
            {
                // convert incoming parameters to native
                uint type = 0;
                int runtimeResult;

                switch (button)
                {
                    case MessageBoxButton.OKCancel:
                        type |= NativeMethods.MB_OKCANCEL;
                        break;
                    case MessageBoxButton.YesNoCancel:
                        type |= NativeMethods.MB_YESNOCANCEL;
                        break;
                    case MessageBoxButton.YesNo:
                        type |= NativeMethods.MB_YESNO;
                        break;
                }

                switch (image)
                {
                    case MessageBoxImage.Warning:
                        type |= NativeMethods.MB_ICONWARNING;
                        break;
                    case MessageBoxImage.Information:
                        type |= NativeMethods.MB_ICONINFORMATION;
                        break;
                    case MessageBoxImage.Error:
                        type |= NativeMethods.MB_ICONERROR;
                        break;
                    case MessageBoxImage.Question:
                        type |= NativeMethods.MB_ICONQUESTION;
                        break;
                }

                // call native portion
                runtimeResult = UnsafeNativeMethods.MessageBox(IntPtr.Zero, message, caption, type);
                // Any return code other than IDOK, IDCANCEL or IDYES is reported as No, not only
                // IDNO.
                switch (runtimeResult)
                {
                    case NativeMethods.IDOK:
                        return MessageBoxResult.OK;
                    case NativeMethods.IDCANCEL:
                        return MessageBoxResult.Cancel;
                    case NativeMethods.IDYES:
                        return MessageBoxResult.Yes;
                    case NativeMethods.IDNO:
                    default:
                        return MessageBoxResult.No;
                }

            }
        }
    }
}
