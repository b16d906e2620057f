// Stand-in for SoftwareFX ChartFX: the chart toolbar, its commands and the command event.
using System;
using System.Collections.Generic;
using System.Drawing;

namespace SoftwareFX.ChartFX
{
    public delegate void CommandUIEventHandler(object sender, CommandUIEventArgs e);

    public class CommandUIEventArgs : EventArgs
    {
        private int _id;
        private bool _handled;

        public CommandUIEventArgs(int id)
        {
            _id = id;
        }

        public int ID
        {
            get { return _id; }
        }

        public bool Handled
        {
            get { return _handled; }
            set { _handled = value; }
        }
    }

    /// <summary>The IDs of the sub-commands a command drops down, by position.</summary>
    public class SubCommandCollection
    {
        private Command _owner;
        internal List<int> Items = new List<int>();

        internal SubCommandCollection(Command owner)
        {
            _owner = owner;
        }

        public int this[int index]
        {
            get { return Items[index]; }
            set
            {
                while (Items.Count <= index)
                    Items.Add(0);
                Items[index] = value;
                _owner.Changed();
            }
        }
    }

    public class Command
    {
        private Chart _chart;
        private int _id;
        private int _picture = -1;
        private string _text;
        private bool _enabled = true;
        private bool _checked;
        private CommandStyle _style;
        private SubCommandCollection _subCommands;

        internal Command(Chart chart, int id)
        {
            _chart = chart;
            _id = id;
            _subCommands = new SubCommandCollection(this);
        }

        public int ID
        {
            get { return _id; }
        }

        /// <summary>An index returned by Commands.AddPicture; other values show the text alone.</summary>
        public int Picture
        {
            get { return _picture; }
            set { _picture = value; Changed(); }
        }

        public string Text
        {
            get { return _text; }
            set { _text = value; Changed(); }
        }

        public bool Enabled
        {
            get { return _enabled; }
            set { _enabled = value; Changed(); }
        }

        public bool Checked
        {
            get { return _checked; }
            set { _checked = value; Changed(); }
        }

        public CommandStyle Style
        {
            get { return _style; }
            set { _style = value; Changed(); }
        }

        public SubCommandCollection SubCommandID
        {
            get { return _subCommands; }
        }

        public void RemoveSubCommand(int index)
        {
            _subCommands.Items.RemoveAt(index);
            Changed();
        }

        internal void Changed()
        {
            _chart.ToolBarChanged();
        }
    }

    /// <summary>
    /// The commands of the chart by ID, and the pictures their buttons show. Reading an ID that
    /// was never added creates its command.
    /// </summary>
    public class CommandCollection
    {
        internal const int PictureBase = 1000;

        private Chart _chart;
        private Dictionary<int, Command> _commands = new Dictionary<int, Command>();
        internal List<Image> Pictures = new List<Image>();

        internal CommandCollection(Chart chart)
        {
            _chart = chart;
        }

        public Command this[int id]
        {
            get
            {
                Command command;
                if (!_commands.TryGetValue(id, out command))
                {
                    command = new Command(_chart, id);
                    _commands.Add(id, command);
                }
                return command;
            }
        }

        public void AddCommand(int id)
        {
            Command command = this[id];
        }

        /// <summary>Returns the value to give Command.Picture.</summary>
        public int AddPicture(Image picture)
        {
            Pictures.Add(picture);
            return PictureBase + Pictures.Count - 1;
        }

        internal Image GetPicture(int picture)
        {
            int index = picture - PictureBase;
            return index >= 0 && index < Pictures.Count ? Pictures[index] : null;
        }
    }

    /// <summary>
    /// The toolbar: the command ID shown at each position (0 is a separator), and the commands.
    /// </summary>
    public class ToolBar
    {
        private const int DEFAULT_LENGTH = 16;

        private Chart _chart;
        private List<int> _positions = new List<int>();
        private CommandCollection _commands;

        internal ToolBar(Chart chart, CommandCollection commands)
        {
            _chart = chart;
            _commands = commands;
            for (int i = 0; i < DEFAULT_LENGTH; i++)
                _positions.Add(0);
        }

        public int this[int position]
        {
            get { return _positions[position]; }
            set { _positions[position] = value; _chart.ToolBarChanged(); }
        }

        public int Length
        {
            get { return _positions.Count; }
        }

        public CommandCollection Commands
        {
            get { return _commands; }
        }

        /// <summary>Inserts count empty positions at index.</summary>
        public void InsertAt(int index, int count)
        {
            for (int i = 0; i < count; i++)
                _positions.Insert(index, 0);
            _chart.ToolBarChanged();
        }

        public void RemoveAt(int index, int count)
        {
            _positions.RemoveRange(index, count);
            _chart.ToolBarChanged();
        }
    }
}
