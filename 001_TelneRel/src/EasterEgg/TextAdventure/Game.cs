namespace TelneRel.EasterEgg.TextAdventure
{
    using System.Collections.Generic;
    using System.Drawing;
    using System.Linq;
    using System.Windows.Forms;

    /// <summary>A key the console takes for itself while the game runs, and what it stands for.</summary>
    internal class KeyMapping
    {
        public KeyMapping(bool control, bool alt, bool shift, Keys keyCode, string sendKeys, string input)
        {
            IsControlPressed = control;
            IsAltPressed = alt;
            IsShiftPressed = shift;
            KeyCode = keyCode;
            SendKeys = sendKeys;
            Input = input;
        }

        public bool IsControlPressed { get; private set; }
        public bool IsAltPressed { get; private set; }
        public bool IsShiftPressed { get; private set; }
        public Keys KeyCode { get; private set; }
        public string SendKeys { get; private set; }
        public string Input { get; private set; }
    }

    /// <summary>
    /// The adventure: a night in the radio station. The player goes from room to room, looks,
    /// takes and uses things; putting the lost tape on air from the transmitter room wins.
    /// </summary>
    internal class Game
    {
        private class Room
        {
            public string Name, Text;
            public Dictionary<EnumDirection, string> Exits = new Dictionary<EnumDirection, string>();
            public List<string> Things = new List<string>();
        }

        private static readonly Dictionary<string, string> Descriptions = new Dictionary<string, string>
        {
            { "torch", "A small torch. It still works." },
            { "key", "A brass key with a label: ROOF." },
            { "tape", "A reel of tape marked 'Midnight show'. The show that never went on air." },
            { "desk", "The mixing desk. Every fader is down; nobody is on air." },
            { "transmitter", "The transmitter hums. It has a tape deck, empty." },
            { "door", "A steel door at the top of the stairs. It is locked." }
        };

        private readonly Dictionary<string, Room> rooms = new Dictionary<string, Room>();
        private readonly List<string> inventory = new List<string>();
        private Room here;
        private bool roofOpen;

        public event ConsoleWritelineHandler ConsoleWriteLine;

        public bool IsRunning { get; private set; }

        public Game()
        {
            Add("studio", "the studio", "The on-air studio, lit only by the clock. A desk fills the room. A door leads north.", new[] { "desk", "torch" }, EnumDirection.North, "corridor");
            Add("corridor", "the corridor", "A long corridor. The archive is east, the studio south, stairs go up.", new string[0], EnumDirection.South, "studio", EnumDirection.East, "archive", EnumDirection.Up, "stairs");
            Add("archive", "the archive", "Shelves of tapes, dark and dusty.", new[] { "tape", "key" }, EnumDirection.West, "corridor");
            Add("stairs", "the stairs", "The top of the stairs. A door leads up to the roof.", new[] { "door" }, EnumDirection.Down, "corridor");
            Add("roof", "the transmitter room", "The transmitter room on the roof. The city lights are below.", new[] { "transmitter" }, EnumDirection.Down, "stairs");
        }

        private void Add(string id, string name, string text, string[] things, params object[] exits)
        {
            Room room = new Room { Name = name, Text = text, Things = new List<string>(things) };
            for (int i = 0; i < exits.Length; i += 2) room.Exits[(EnumDirection)exits[i]] = (string)exits[i + 1];
            rooms[id] = room;
        }

        public void Start()
        {
            IsRunning = true;
            inventory.Clear();
            roofOpen = false;
            here = rooms["studio"];
            Write("RADIO NIGHT - a text adventure. Type help for the commands.", Color.Yellow);
            Describe();
        }

        /// <summary>One line the player typed.</summary>
        public void Update(string input)
        {
            if (!IsRunning) return;
            string command = (input ?? string.Empty).Trim().ToLower();
            if (command.Length == 0) return;
            if (command.StartsWith("go ")) command = command.Substring(3).Trim();

            EnumDirection direction = MultiDescription.GetDirection(command);
            if (direction != EnumDirection.Undefined)
            {
                Go(direction);
                return;
            }
            string thing;
            EnumAction action = MultiDescription.GetAction(command, out thing);
            switch (action)
            {
                case EnumAction.See: Describe(); break;
                case EnumAction.LookAt: LookAt(thing); break;
                case EnumAction.Take: Take(thing); break;
                case EnumAction.Use: Use(thing); break;
                case EnumAction.Inventory: Write(inventory.Count == 0 ? "You carry nothing." : "You carry: " + string.Join(", ", inventory) + ".", Color.White); break;
                case EnumAction.Help: Write("Commands: n, s, e, w, u, d (or go north ...), see, look at <thing>, take <thing>, use <thing>, inventory, quit.", Color.White); break;
                case EnumAction.Offense: Write("Mind your language, this is a family station.", Color.Red); break;
                case EnumAction.Quit:
                    Write("Good night.", Color.Yellow);
                    IsRunning = false;
                    break;
                default: Write("I don't understand that.", Color.Gray); break;
            }
        }

        private void Go(EnumDirection direction)
        {
            string to;
            if (!here.Exits.TryGetValue(direction, out to)) { Write("You can't go that way.", Color.Gray); return; }
            here = rooms[to];
            Describe();
        }

        private void Describe()
        {
            string text = "You are in " + here.Name + ". " + here.Text;
            List<string> visible = here.Things.Where(t => t != "desk" && t != "transmitter" && t != "door").ToList();
            if (visible.Count > 0) text += " You see: " + string.Join(", ", visible) + ".";
            Write(text, Color.White);
        }

        private void LookAt(string thing)
        {
            if (!here.Things.Contains(thing) && !inventory.Contains(thing)) { Write("There is no " + thing + " here.", Color.Gray); return; }
            Write(Descriptions[thing], Color.White);
        }

        private void Take(string thing)
        {
            if (!here.Things.Contains(thing)) { Write("There is no " + thing + " here.", Color.Gray); return; }
            if (thing == "desk" || thing == "transmitter" || thing == "door") { Write("It won't move.", Color.Gray); return; }
            here.Things.Remove(thing);
            inventory.Add(thing);
            Write("Taken: " + thing + ".", Color.Green);
        }

        private void Use(string thing)
        {
            if (!inventory.Contains(thing)) { Write("You have no " + thing + ".", Color.Gray); return; }
            if (thing == "key" && here == rooms["stairs"] && !roofOpen)
            {
                roofOpen = true;
                here.Exits[EnumDirection.Up] = "roof";
                Write("The key turns. The door to the roof opens.", Color.Green);
            }
            else if (thing == "tape" && here == rooms["roof"])
            {
                inventory.Remove(thing);
                Write("You thread the tape into the transmitter. The midnight show goes on air at last. YOU WIN! Type quit to leave.", Color.Yellow);
            }
            else if (thing == "torch") Write("The torch lights up the room.", Color.White);
            else Write("Nothing happens.", Color.Gray);
        }

        private void Write(string text, Color color)
        {
            if (ConsoleWriteLine != null) ConsoleWriteLine("\n" + text, color);
        }
    }
}
