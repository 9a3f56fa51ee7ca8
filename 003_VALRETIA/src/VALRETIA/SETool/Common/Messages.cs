/*
 * Sends program messages and questions to a message box, the console, or both, and writes most
 * messages to a log4net logger. An optional NLS translation turns a key plus a chapter, with up to
 * two insert values, into text before output. The output targets, caption, verbose mode, default
 * severity and default buttons are set as properties after construction. With neither
 * DoMessageForm nor DoMessageConsole set, nothing is displayed and questions return
 * DialogResult.None. On the console, normal messages appear only in verbose mode, while warnings
 * and errors always print.
 */
using System;
using log4net; 

using VALRETIA.SETool.Common;
using VALRETIA.Framework.Text;

using System.Windows.Forms;

namespace VALRETIA.SETool.Common
{
    class Messages
    {
        // Enum for message severity
        public enum ESeverity { Normal, Warning, Error }

        private NLS _translation;

        /// <summary>
        /// Static logger named after the Messages type: inside a static field initializer,
        /// GetCurrentMethod is the static constructor, whose declaring type is Messages.
        /// </summary>
        private static readonly ILog _logger = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        #region Message window settings

        /// <summary>
        /// Starts with no translation, an OK button, the first button as default and normal
        /// severity. Both display flags start false, so nothing is shown until a caller turns one
        /// on.
        /// </summary>
        public Messages()
        {
            _translation = null;
            DefaultButtons = MessageBoxButtons.OK;
            DefaultDefaultButton = MessageBoxDefaultButton.Button1;
            DefaultSeverity = ESeverity.Normal;
        }

        /// <summary>
        /// A null NLS behaves like the parameterless form, so keys are shown untranslated.
        /// </summary>
        public Messages(NLS translate) : this()
        {
            _translation = translate;
        }

        // Messages showing on MessageForm
        public bool DoMessageForm { get; set; }

        // Messages showing on Console
        public bool DoMessageConsole { get; set; }

        // Caption for messages 
        public string MessageCaption { get; set; }

        // Show this severity if severity value is not set on type Show();
        public ESeverity DefaultSeverity { get; set; }

        // Show this Button set if not set in GetAnswer()
        public MessageBoxButtons DefaultButtons { get; set; }

        public MessageBoxDefaultButton DefaultDefaultButton { get; set; }

        // Usefull messages
        public bool VerboseMode { get; set; }



        #endregion Message window settings

        #region ShowMessage

        /// <summary>
        /// Logs at Warn level whatever the default severity is, then shows the text with
        /// DefaultSeverity.
        /// </summary>
        public void Show(string messageText)
        {
            _logger.Warn(messageText);
            ShowMessage(messageText, DefaultSeverity);
        }

        /// <summary>
        /// Unlike the other Show overloads, this one writes nothing to the log.
        /// </summary>
        public void Show(string messageText, ESeverity severity)
        {
            ShowMessage(messageText, severity);
        }

        /// <summary>
        /// Without an NLS the key itself is shown; otherwise NLTranslate looks it up in
        /// transChapter. The resulting text is both logged and shown.
        /// </summary>
        public void Show(string messageText, ESeverity severity, string transChapter)
        {
            string t = messageText;

            if (_translation != null)
            {
                t = _translation.NLTranslate(transChapter, messageText);
            }

            _logger.Warn(t);
            ShowMessage(t, severity);
        }

        /// <summary>
        /// Works like the chapter overload but passes one insert value to NLTranslate.
        /// </summary>
        public void Show(string messageText, ESeverity severity, string transChapter, string Opt1)
        {
            string t = messageText;

            if (_translation != null)
            {
                t = _translation.NLTranslate(transChapter, messageText, Opt1);
            }

            _logger.Warn(t);
            ShowMessage(t, severity);
        }

        public void Show(string messageText, ESeverity severity, string transChapter, string Opt1, string Opt2)
        {
            string t = messageText;

            if (_translation != null)
            {
                t = _translation.NLTranslate(transChapter, messageText, Opt1, Opt2);
            }

            _logger.Warn(t);
            ShowMessage(t, severity);
        }

        #endregion ShowMessage


        #region GetAnswer

        /// <summary>
        /// All question overloads use DefaultSeverity and DefaultDefaultButton; they differ only in
        /// buttons and translation.
        /// </summary>
        public DialogResult GetAnswer(string messageText)
        {
            return GetAnswer(messageText, this.DefaultButtons);
        }

        public DialogResult GetAnswer(string messageText, MessageBoxButtons buttons)
        {
            return ShowQuestion(messageText, this.DefaultSeverity, buttons, this.DefaultDefaultButton);
        }

        /// <summary>
        /// Translates with no insert values and uses the default buttons. The two-argument form
        /// with buttons never translates.
        /// </summary>
        public DialogResult GetAnswer(string messageText, string transChapter)
        {
            string t = messageText;

            if (_translation != null)
            {
                t = _translation.NLTranslate(transChapter, messageText);
            }

            return ShowQuestion(t, this.DefaultSeverity, this.DefaultButtons, this.DefaultDefaultButton);
        }

        public DialogResult GetAnswer(string messageText, MessageBoxButtons buttons, string transChapter, string Opt1)
        {
            string t = messageText;

            if (_translation != null)
            {
                t = _translation.NLTranslate(transChapter, messageText, Opt1);
            }

            return ShowQuestion(t, this.DefaultSeverity, buttons, this.DefaultDefaultButton);
        }

        public DialogResult GetAnswer(string messageText, MessageBoxButtons buttons, string transChapter, string Opt1, string Opt2)
        {
            string t = messageText;

            if (_translation != null)
            {
                t = _translation.NLTranslate(transChapter, messageText, Opt1, Opt2);
            }

            return ShowQuestion(t, this.DefaultSeverity, buttons, this.DefaultDefaultButton);
        }


        #endregion GetAnswer

        /// <summary>
        /// Form and console output are independent, so with both flags set a message is shown in a
        /// box and also printed. The icons are none for Normal, Asterisk for Warning and
        /// Exclamation for Error. A console line looks like "[stamp]Caption(Error):: text"; a
        /// Normal message carries no severity tag and prints only in verbose mode.
        /// </summary>
        private void ShowMessage(string message, ESeverity severity)
        {
            if (this.DoMessageForm)
            {
                MessageBoxIcon icon = MessageBoxIcon.None;
                switch (severity)
                {
                    case ESeverity.Normal:
                        icon = MessageBoxIcon.None;
                        break;

                    case ESeverity.Warning:
                        icon = MessageBoxIcon.Asterisk;
                        break;

                    case ESeverity.Error:
                        icon = MessageBoxIcon.Exclamation;
                        break;

                }
                // The box offers only an OK button, and its result is not used.
                MessageBox.Show(message, this.MessageCaption, MessageBoxButtons.OK, icon);
            }

            if (this.DoMessageConsole)
            {
                string sev = "";
                bool printMessage = false;
                if (severity != ESeverity.Normal)
                {
                    sev = "(" + severity.ToString() + ")";
                    printMessage = true;
                }

                if (this.VerboseMode || printMessage)
                {
                    Console.WriteLine(this.TimeStamp() + this.MessageCaption + sev + ":: " + message);
                }
            }
        }

        /// <summary>
        /// Returns the button the user pressed in the box. Console mode reads no input and answers
        /// with the default button, which overwrites the box answer when both flags are set.
        /// </summary>
        private DialogResult ShowQuestion(string message, ESeverity severity, MessageBoxButtons btn, MessageBoxDefaultButton def)
        {
            DialogResult userInput = DialogResult.None;

            if (this.DoMessageForm)
            {
                MessageBoxIcon icon = MessageBoxIcon.Question;
                switch (severity)
                {
                    case ESeverity.Normal:
                        icon = MessageBoxIcon.Question;
                        break;

                    case ESeverity.Warning:
                        icon = MessageBoxIcon.Asterisk;
                        break;

                    case ESeverity.Error:
                        icon = MessageBoxIcon.Exclamation;
                        break;

                }

                userInput = MessageBox.Show(message, this.MessageCaption, btn, icon, def);
            }

            if (this.DoMessageConsole)
            {
                // Maps the default button position to its result. For example, YesNoCancel with
                // Button3 gives Cancel, OKCancel with Button3 gives None, and OK or any other
                // unlisted button set gives OK. The answer is appended after "-->", and unlike
                // ShowMessage the line prints even for normal severity outside verbose mode.
                switch (btn)
                {
                    case MessageBoxButtons.AbortRetryIgnore:
                        if (def == MessageBoxDefaultButton.Button1)
                            userInput = DialogResult.Abort;
                        else if (def == MessageBoxDefaultButton.Button2)
                            userInput = DialogResult.Retry;
                        else if (def == MessageBoxDefaultButton.Button3)
                            userInput = DialogResult.Ignore;
                        break;

                    case MessageBoxButtons.OKCancel:
                        if (def == MessageBoxDefaultButton.Button1)
                            userInput = DialogResult.OK;
                        else if (def == MessageBoxDefaultButton.Button2)
                            userInput = DialogResult.Cancel;
                        else if (def == MessageBoxDefaultButton.Button3)
                            userInput = DialogResult.None;
                        break;

                    case MessageBoxButtons.RetryCancel:
                        if (def == MessageBoxDefaultButton.Button1)
                            userInput = DialogResult.Retry;
                        else if (def == MessageBoxDefaultButton.Button2)
                            userInput = DialogResult.Cancel;
                        else if (def == MessageBoxDefaultButton.Button3)
                            userInput = DialogResult.None;
                        break;

                    case MessageBoxButtons.YesNo:
                        if (def == MessageBoxDefaultButton.Button1)
                            userInput = DialogResult.Yes;
                        else if (def == MessageBoxDefaultButton.Button2)
                            userInput = DialogResult.No;
                        else if (def == MessageBoxDefaultButton.Button3)
                            userInput = DialogResult.None;
                        break;

                    case MessageBoxButtons.YesNoCancel:
                        if (def == MessageBoxDefaultButton.Button1)
                            userInput = DialogResult.Yes;
                        else if (def == MessageBoxDefaultButton.Button2)
                            userInput = DialogResult.No;
                        else if (def == MessageBoxDefaultButton.Button3)
                            userInput = DialogResult.Cancel;
                        break;

                    default:
                        userInput = DialogResult.OK;
                        break;
                }

                string sev = "";
                if (severity != ESeverity.Normal)
                {
                    sev = "(" + severity.ToString() + ")";
                }

                Console.WriteLine(this.TimeStamp() + this.MessageCaption + sev + ":: " + message + "-->" + userInput.ToString());
            }


            return userInput;
        }

        /// <summary>
        /// Local time in the "u" sortable pattern, wrapped in brackets, used as the prefix of every
        /// console line.
        /// </summary>
        private string TimeStamp()
        {
            DateTime stamp = DateTime.Now;
            return "[" + stamp.ToString("u") + "]";
        }

    }
}
