/*
 * Maps typed text to EnumAction and EnumDirection values and runs a text adventure in a
 * console-style text box. Each enum field can carry several MultiDescription words, and the lookup
 * methods build a static per-enum cache by reflection on first use and then scan it. TextAdventure
 * hides the host form's controls, adds a ConsoleRichTextBox and starts its game. A timer then
 * closes the form with DialogResult OK once the game stops running. The console box colours game
 * output, tracks where the user's input begins, and on Return hands the typed text to the game's
 * Update.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.TextAdventure
{
    /// <summary>
    /// Multi Description Attribute, can hold more then one description
    /// </summary>
    [AttributeUsage(AttributeTargets.All, AllowMultiple = true)]
    internal class MultiDescription : DescriptionAttribute
    {
        /// <summary>
        /// Caches shared by all callers, filled on first lookup: each key is an enum field and each
        /// value holds all MultiDescription attributes on that field.
        /// </summary>
        private static Dictionary<FieldInfo, MultiDescription[]> actions;
        private static Dictionary<FieldInfo, MultiDescription[]> directions;

        public MultiDescription(string description)
            : base(description) { }

        /// <summary>
        /// Rebuilds the action cache from scratch; fields without any MultiDescription are left
        /// out, so they can never be returned by a lookup.
        /// </summary>
        private static void GetActions()
        {
            actions = new Dictionary<FieldInfo, MultiDescription[]>();
            FieldInfo[] me = typeof(EnumAction).GetFields();
            if (me == null || me.Length == 0) return;
            MultiDescription[] mda;
            foreach (FieldInfo fi in me)
            {
                mda = fi.GetCustomAttributes(typeof(MultiDescription), false) as MultiDescription[];
                if (mda == null || mda.Length == 0) { continue; }
                actions.Add(fi, mda);
                mda = null;
            }
            me = null;
        }

        /// <summary>
        /// Exact, case-insensitive match of the whole string against every description; for a field
        /// tagged with "walk", input "WALK" returns that field's value, while "walk north" returns
        /// None.
        /// </summary>
        public static EnumAction GetAction(string description)
        {
            EnumAction ret = EnumAction.None;
            if (string.IsNullOrEmpty(description)) return ret;
            if (actions == null) GetActions();
            if (actions == null || actions.Count == 0) return ret;
            foreach (FieldInfo fi in actions.Keys)
            {
                MultiDescription[] mda = (MultiDescription[])actions[fi];
                foreach (MultiDescription md in mda)
                {
                    if (string.Compare(md.Description, description, true) != 0) { continue; }
                    // GetValue on a static enum field ignores its argument, so the description
                    // passed here has no effect; the boxed value is cast back to EnumAction.
                    ret = (EnumAction)fi.GetValue(md.Description);
                    break;
                }
                mda = null;
                // The scan stops once a value other than None is found, so a match on a field
                // whose value is None lets the search continue.
                if (ret != EnumAction.None) { break; }
            }
            return ret;
        }


        private static void GetDirections()
        {
            directions = new Dictionary<FieldInfo, MultiDescription[]>();
            FieldInfo[] me = typeof(EnumDirection).GetFields();
            if (me == null || me.Length == 0) return;
            MultiDescription[] mda;
            foreach (FieldInfo fi in me)
            {
                mda = fi.GetCustomAttributes(typeof(MultiDescription), false) as MultiDescription[];
                if (mda == null || mda.Length == 0) { continue; }
                directions.Add(fi, mda);
                mda = null;
            }
            me = null;
        }

        /// <summary>
        /// Same lookup as GetAction over the direction cache, with Undefined as the no-match
        /// result.
        /// </summary>
        public static EnumDirection GetDirection(string description)
        {
            EnumDirection ret = EnumDirection.Undefined;
            if (string.IsNullOrEmpty(description)) return ret;
            if (directions == null) GetDirections();
            if (directions == null || directions.Count == 0) return ret;
            foreach (FieldInfo fi in directions.Keys)
            {
                MultiDescription[] mda = (MultiDescription[])directions[fi];
                foreach (MultiDescription md in mda)
                {
                    if (string.Compare(md.Description, description, true) != 0) { continue; }
                    ret = (EnumDirection)fi.GetValue(md.Description);
                    break;
                }
                mda = null;
                if (ret != EnumDirection.Undefined) { break; }
            }
            return ret;
        }

        /// <summary>
        /// Prefix match: the first description the command starts with (case-sensitive) chooses the
        /// action, and the rest becomes the parameter. The parameter is the lowercased command with
        /// every occurrence of that description removed, then trimmed. Example: "take lamp" with
        /// description "take" gives "lamp".
        /// </summary>
        public static EnumAction GetAction(string command, out string sParmCommand)
        {

            sParmCommand = string.Empty;
            EnumAction ret = EnumAction.None;
            if (string.IsNullOrEmpty(command)) return ret;
            if (actions == null) GetActions();
            if (actions == null || actions.Count == 0) return ret;
            foreach (FieldInfo fi in actions.Keys)
            {
                MultiDescription[] mda = (MultiDescription[])actions[fi];
                foreach (MultiDescription md in mda)
                {
                    if (!command.StartsWith(md.Description)) { continue; }
                    sParmCommand = command.ToLower().Replace(md.Description, string.Empty).Trim();
                    ret = (EnumAction)fi.GetValue(md.Description);
                    break;
                }
                mda = null;
                if (ret != EnumAction.None) { break; }
            }
            return ret;
        }
    }

    /// <summary>
    /// Text AdventureEasterEgg
    /// </summary>
    internal class TextAdventure : IEasterEgg, IDisposable
    {
        public event RefreshRequest OnRefreshRequest;

        public string Key
        {
            get { return key; }
        }
        /// <summary>
        /// Polls the game every 101 ms; created in Initialize and released in Dispose.
        /// </summary>
        private Timer tmr = null;
        private string key = "984";

        private ConsoleRichTextBox picEasterEgg;

        public TextAdventure()
        { }

        /// <summary>
        /// Applies the same single-container check as the Tetris egg, then replaces the container's
        /// visible content with the console box.
        /// </summary>
        public bool Initialize(Form form)
        {
            bool ret = false;
            if (form == null) return ret;
            if (form.Controls == null) return ret;
            if (form.Controls.Count != 1) return ret;
            Control parent = form.Controls[0];
            if (parent == null) return ret;
            if (parent.Controls == null) return ret;
            foreach (Control ctrl in parent.Controls) ctrl.Visible = false;
            //===========================
            picEasterEgg = new ConsoleRichTextBox();
            picEasterEgg.BackColor = Color.Black;
            picEasterEgg.Location = new System.Drawing.Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            picEasterEgg.Size = new Size(parent.Width, parent.Height);
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;
            parent.Controls.Add(picEasterEgg);
            form.KeyPreview = true;
            // Double-clicking the form wipes the console and makes the whole box the input region
            // again.
            form.DoubleClick += (s, e) => {  picEasterEgg.ClearOutput(); };
            // The game is started before the timer is enabled, so the first tick checks a game
            // that has already had Start called.
            picEasterEgg.Start();
            tmr = new Timer();
            tmr.Interval = 101;
            tmr.Tick += (sender, e) =>
            {
                // While the game runs the tick does nothing. Once it stops, the form is closed
                // with OK and disposed, with any exception discarded. The captured form is nulled
                // so a later tick skips this step.
                if (picEasterEgg.IsProcessRunning) return;
                if (form != null)
                {
                    try
                    {
                        form.DialogResult = System.Windows.Forms.DialogResult.OK;
                        form.Close();
                        form.Dispose();
                        form = null;
                    }
                    catch { }
                }
                tmr.Enabled = false;
            };
            tmr.Enabled = true;
            ret = true;
            return ret;
        }

        /// <summary>
        /// The timer is disabled before disposal so no tick fires against a disposed box.
        /// </summary>
        public void Dispose()
        {
            if (picEasterEgg != null)
                picEasterEgg.Dispose();
            picEasterEgg = null;
            if (tmr != null)
            {
                tmr.Enabled = false;
                tmr.Dispose();
                tmr = null;
            }
        }
    }

    /// <summary>
    /// A RichTextBox used as a console: text before inputStart is output written by the game, and
    /// text from inputStart to the caret is the command being typed.
    /// </summary>
    internal class ConsoleRichTextBox : RichTextBox
    {
        public event ConsoleEventHanlder OnConsoleOutput;
        public event ConsoleEventHanlder OnConsoleInput;

        /// <summary>
        /// The last command sent, used by WriteOutput to drop game output that merely repeats it.
        /// </summary>
        private string lastInput;
        private Game game = null;
        private List<KeyMapping> keyMappings = new List<KeyMapping>();

        [Browsable(false)]
        public bool IsProcessRunning
        {
            get { return game != null && game.IsRunning; }
        }

        [Browsable(false)]
        public List<KeyMapping> KeyMappings
        {
            get { return keyMappings; }
        }

        /// <summary>
        /// Set to -1 until the first output or ClearOutput.
        /// </summary>
        private int inputStart = -1;

        public ConsoleRichTextBox()
        {
            AcceptsTab = true;
            BackColor = Color.Black;
            Dock = DockStyle.Fill;
            Font = new Font("Lucida Console", 9F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            ForeColor = Color.White;
            Location = new System.Drawing.Point(0, 0);
            Name = "richTextBoxConsole";
            ReadOnly = false;
            Size = new Size(150, 150);
            TabIndex = 0;
            Text = "";
            // Key mappings exist before the game is created and its output handler wired, so the
            // first keystroke can already be checked against them.
            InitialiseKeyMappings();
            game = new Game();
            game.ConsoleWriteLine += new ConsoleWritelineHandler(Game_ConsoleWriteLine);
            KeyDown += new KeyEventHandler(richTextBoxConsole_KeyDown);
        }

        private void InitialiseKeyMappings()
        {
            // While the game runs, any key press matching one of these mappings (Tab, Ctrl+C) is
            // swallowed by the key-down handler.
            keyMappings.Add(new KeyMapping(false, false, false, Keys.Tab, "{TAB}", "\t"));
            keyMappings.Add(new KeyMapping(true, false, false, Keys.C, "^(c)", "\x03\r\n"));
        }

        private void richTextBoxConsole_KeyDown(object sender, KeyEventArgs e)
        {
            if (IsProcessRunning)
            {
                // A mapping matches only when the key and all three modifier states agree exactly.
                IEnumerable<KeyMapping> keyMapping = keyMappings.Where(k => k.KeyCode == e.KeyCode && k.IsAltPressed == e.Alt && k.IsControlPressed == e.Control && k.IsShiftPressed == e.Shift);
                if (keyMapping.Count() > 0)
                {
                    e.SuppressKeyPress = true;
                    return;
                }
            }


            // Suppress backspace and return if the caret is not in input region
            if (SelectionStart <= inputStart && e.KeyCode == Keys.Back)
                e.SuppressKeyPress = true;

            // With the caret inside the output region, only the arrow keys and Ctrl+C get through,
            // so earlier output cannot be edited.
            if (SelectionStart < inputStart)
            {
                if (e.KeyCode != Keys.Left && e.KeyCode != Keys.Right && e.KeyCode != Keys.Up && e.KeyCode != Keys.Down && (e.KeyCode != Keys.C || !e.Control))
                {
                    e.SuppressKeyPress = true;
                }
            }

            // On Return the command is the text from inputStart up to the caret; with inputStart
            // 120 and the caret at 128, eight characters are taken. Echo is off because the text
            // is already in the box.
            if (e.KeyCode == Keys.Return)
            {
                int len = SelectionStart - inputStart;
                if (len < 0)
                {
                    e.SuppressKeyPress = true;    // Input caret moved before Return pressed
                }
                else
                {
                    string input = Text.Substring(inputStart, len);
                    WriteInput(input, Color.White, false);
                }
            }
        }

       

        /// <summary>
        /// Output equal to the last command, with or without its CRLF, is skipped: after "look", an
        /// output of "look\r\n" is dropped.
        /// </summary>
        public void WriteOutput(string output, Color color)
        {
            if (!string.IsNullOrEmpty(lastInput) && (output == lastInput || output.Replace("\r\n", "") == lastInput)) return;
            try
            {
                // Invoke runs the update on the control's UI thread; any exception from it is
                // discarded.
                Invoke(new Action(() =>
                {
                    SelectionColor = color;
                    // The new text replaces the current selection with itself plus the output, so
                    // it lands at the caret and keeps any selected text. The input region then
                    // starts right after it.
                    SelectedText = SelectedText + output;
                    inputStart = this.SelectionStart;
                }));
            }
            catch
            { }
        }

        /// <summary>
        /// With the box empty, input starts at 0.
        /// </summary>
        public void ClearOutput()
        {
            Clear();
            inputStart = 0;
        }


        public void WriteInput(string input, Color color, bool echo)
        {
            try
            {
                Invoke(new Action(() =>
                {
                    if (echo)
                    {
                        SelectionColor = color;
                        SelectedText = SelectedText + input;
                        inputStart = this.SelectionStart;
                    }
                    // The command is remembered before the game sees it, so its echo in the game's
                    // output is filtered out.
                    lastInput = input;
                    FireConsoleInputEvent(input);
                }));

            }
            catch { }
        }


        /// <summary>
        /// Focus goes to the box so the first key presses reach its key-down handler.
        /// </summary>
        public void Start()
        {
            Focus();
            game.Start();
        }

        public void Stop()
        {
        }


        private void FireConsoleOutputEvent(string content)
        {
            if (OnConsoleOutput != null) OnConsoleOutput(content);
        }

        private void FireConsoleInputEvent(string content)
        {
            // The game receives the command with newlines removed, while OnConsoleInput
            // subscribers get the original text.
            string sContent = content.Replace("\n", "");
            if (game != null) game.Update(sContent);
            if (OnConsoleInput != null) OnConsoleInput(content);
        }


        /// <summary>
        /// Handles each line the game writes: it is shown in the console first, then passed on to
        /// OnConsoleOutput subscribers.
        /// </summary>
        private void Game_ConsoleWriteLine(string message, Color c)
        {
            WriteOutput(message, c);
            FireConsoleOutputEvent(message);
        }




    }

}
