/*
 * Builds the two button areas of the Application Table and stores them in the shared
 * ApplicationTable as hex strings with two characters per byte. One area holds single buttons and
 * the other holds buttons flagged as multiple, which carry several key codes. Compile adds up the
 * lengths of the areas that precede the button areas to get the byte offset of the single-button
 * area, builds it, then adds its length to get the offset of the multiple-button area. Each area
 * is a 4-byte header, fixed-size button records and a trailing FixedTable of task bytecode that
 * the records point into. The logs read the stored areas back from the table.
 */
using System;
using System.Collections.Generic;
using System.Text;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    /// <summary>
    /// Компилятор таблиц кнопок приложения
    /// </summary>
    /// <remarks>Компилирует 2 таблицы BUTTON_UDTBL Single и Multiple Button</remarks>
    internal class ButtonCompiler : IAreaCompiler
    {
        /// <summary>
        /// Ссылка на приложение
        /// </summary>
        private IDisplayApplication _appl;

        /// <summary>
        /// Флаг разрешения записи лога
        /// </summary>
        private bool _logEnabled;

        /// <summary>
        /// Компилятор и контейнер Application Table - необходим для записи робочих result-таблиц
        /// </summary>
        private ApplicationTable _container;

        /// <summary>
        /// Конструктор
        /// </summary>
        internal ButtonCompiler( IDisplayApplication appl, ApplicationTable table)
        {
            // The table is shared with the other sub-compilers: this compiler reads the preceding
            // areas from it and writes its own areas into it.
            _appl = appl;
            _logEnabled = false;
            _container = table;
        }

        #region IAreaCompiler Members

        public void SetApplication( IDisplayApplication app )
        {
            // Nothing in the table changes here; the new application is used from the next Compile
            // on.
            _appl = app;
        }

        /// <summary>
        /// Функция для компиляции таблиц в бинарный код и запись их в контейнер _container
        /// </summary>
        /// <param name="logEnabled">Parameter providing the possibility of performing a log record during table compilation</param>
        /// <returns>Скомпилированные области кнопок</returns>
        public StringBuilder Compile(bool logEnabled)
        {
            // Remembered for the log methods, which report on the areas stored by the last
            // Compile.
            _logEnabled = logEnabled;
            StringBuilder res = new StringBuilder();
            // With no button collection nothing is built, neither button area is written to the
            // table, and an empty result comes back.
            if (_appl.ApplicationButtons != null)
            {
                // These ten areas must be exactly the ones, in the same order, that
                // ApplicationTableCompiler places before ButtonArea, because their total size is
                // taken as the absolute start of the single-button area.
                StringBuilder tempArea = new StringBuilder();
                tempArea.Append(_container.GetArea(eDBTableType.DataPointArea));
                tempArea.Append(_container.GetArea(eDBTableType.DeviceArea));
                tempArea.Append(_container.GetArea(eDBTableType.ResourceArea).ToString());
                tempArea.Append(_container.GetArea(eDBTableType.LanguageArea).ToString());
                tempArea.Append(_container.GetArea(eDBTableType.LedArea).ToString());
                tempArea.Append(_container.GetArea(eDBTableType.PageArea).ToString());
                tempArea.Append(_container.GetArea(eDBTableType.FolderArea).ToString());
                tempArea.Append(_container.GetArea(eDBTableType.ButtonJumpEvtArea).ToString());
                tempArea.Append(_container.GetArea(eDBTableType.ButtonNoACKEvtArea).ToString());
                tempArea.Append(_container.GetArea(eDBTableType.DevDataEvtArea).ToString());

                // Halving the hex length gives bytes: 200 characters of preceding areas give an
                // offset of 100.
                int tableOffset = (int)(tempArea.Length / 2);

                StringBuilder singleButtonLog = _compileSingleButtonArea(tableOffset);
                res.Append(singleButtonLog.ToString());

                // The single-button area lies directly before the multiple-button area, so its
                // length is added first. For example, a 40-character single area moves the offset
                // from 100 to 120.
                tempArea.Append( singleButtonLog );

                tableOffset = (int)(tempArea.Length / 2);

                StringBuilder multipleButtonLog = _compileMultipleButtonsArea(tableOffset);
                res.Append(multipleButtonLog.ToString());
            }

            // The joined areas are returned, although both were already stored in the table
            // through SetArea.
            return res;
        }

        /// <summary>
        /// Функция для получения лога компиляции текущего объекта
        /// </summary>
        /// <param name="type">тип лога: текстовый или в XML формате</param>
        /// <returns>Лог компиляции объекта</returns>
        public StringBuilder GetLog(eLogFormat type)
        {
            // Any format other than Txt gets the XML log.
            if (type == eLogFormat.Txt)
                return _getTextualLog();
            return _getXMLLog();
        }

        #endregion

        #region private methods

        /// <summary>
        /// Header 0x16, button count, task count and a zero byte, then one 8-byte record per
        /// written button, then the task table. A record holds the key code, the fixed-task code,
        /// the password level and the flags, followed by the press and release list pointers.
        /// </summary>
        private StringBuilder _compileSingleButtonArea(int TableOffset) 
        {
            StringBuilder resArea = new StringBuilder();
            StringBuilder PacketBuffer = new StringBuilder();
            FixedTable TaskTable = new FixedTable();

            int NumTasks = 0;
            int NumButtons = 0;

            // Подсчитываем число кнопок и их задач
            foreach (IApplicationButton btn in _appl.ApplicationButtons)
            {
                // A first pass only counts, because the header and the task-data offset need the
                // totals before any record is written. Default buttons are left out of NumButtons,
                // since the second pass gives them no record.
                if (btn.IsMultipleButton == false)
                {
                    NumTasks += btn.TaskOnPress.Count;
                    NumTasks += btn.TaskOnRelease.Count;
                    if (!_isDefaultButton(btn))
                        NumButtons++;
                }
            }
            ICompilableCharactersInfo characters = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            foreach (IApplicationButton btn in _appl.ApplicationButtons)
            {
                if (btn.IsMultipleButton == false)
                {
                    // Находим специальные задачи
                    ITask fixedTask = null;
                    // Only the first fixed press task is used. Its code goes into the record's
                    // special-code byte rather than into the task data, so it is taken off the
                    // task count.
                    foreach (IApplicationTask task in btn.TaskOnPress)
                    {
                        if (task.Task.IsFixedTask)
                        {
                            fixedTask = task.Task;
                            NumTasks--;
                            break;
                        }
                    }
                    // Если была найдена специальная задача, то запоминаем её код и уменьшаем длину списка задач на нажатие кнопки
                    int specialCode = 0;
                    // Feeds the flags byte, so it excludes the fixed task: a fixed task plus two
                    // other press tasks gives 2.
                    int tasksOnPressLen = btn.TaskOnPress.Count;
                    if (fixedTask != null)
                    {
                        specialCode = ((fixedTask as IFirmwareTask).FirmwareCode);
                        // проверяем то, является ли набор заданных на кнопку задач дефолтным, в этом 
                        // случае мы не пишем данные про кнопку (первый проход её не посчитал)
                        if (_isDefaultButton(btn))
                        {
                            // A default button gets no record, which matches its absence from
                            // NumButtons.
                            continue;
                        }
                        --tasksOnPressLen;
                    }
                    // Заполняем буфер кнопки
                    int code = (btn.Buttons[0] as IFirmwareItem).FirmwareCode;
                    // Only the first key of a single button is written.
                    PacketBuffer.Append( characters.ToHex( code, 2 ) );
                    PacketBuffer.Append( characters.ToHex( specialCode, 2 ) );
                    PacketBuffer.Append( characters.ToHex( btn.PasswordLevel.Id, 2 ) );

                    // The flags byte puts autorepeat in 0x80, adds the press count times 0x20 and
                    // the release count times 0x08. Autorepeat with 2 press tasks and 1 release
                    // task gives 0x80+0x40+0x08 = 0xC8.
                    long flags = (btn.Autorepeat ? 1 : 0) * 0x80 + tasksOnPressLen * 0x20 +
                        btn.TaskOnRelease.Count * 0x08;
                    PacketBuffer.Append( characters.ToHex(flags, 2));

                    // Task lists begin after the 4-byte header and the button records. For
                    // example, with offset 100 and 3 buttons, the task data starts at 100+3*8+4 =
                    // 128. Default buttons, which are skipped, are left out of this count.
                    long taskAreaOffset = TableOffset + (NumButtons * 8 + 4);
                    // Press and release lists share one FixedTable and one base offset. Each call
                    // yields FFFF or the pointer that Add returns for that list.
                    string tasksOnPress = this._buildButtonTasksAreas(btn.TaskOnPress, ref TaskTable, (int)taskAreaOffset);
                    PacketBuffer.Append(tasksOnPress);

                    string tasksOnRelease = this._buildButtonTasksAreas(btn.TaskOnRelease, ref TaskTable, (int)taskAreaOffset);
                    PacketBuffer.Append(tasksOnRelease);
                }
            }
            // Task bytecode follows all records, at the position taskAreaOffset assumes.
            PacketBuffer.Append(TaskTable.TableStream.ToString());

            // If no button data was produced, the area is not stored and an empty builder is
            // returned.
            if (PacketBuffer.Length > 0)
            {
                // This header is the 4 bytes counted in the offset arithmetic.
                resArea.Append(characters.ToHex(0x16, 2));
                resArea.Append(characters.ToHex(NumButtons, 2));
                resArea.Append(characters.ToHex(NumTasks, 2));
                resArea.Append("00");
                resArea.Append(PacketBuffer.ToString());

                _container.SetArea(eDBTableType.ButtonArea, resArea);
            }
            return resArea;
        }
                       
        /// <summary>
        /// Same layout as the single area, but with header 0x17 and 10-byte records. Fixed tasks
        /// are not moved into a special code here, so the flags and the task count use the full
        /// list lengths.
        /// </summary>
        private StringBuilder _compileMultipleButtonsArea(int TableOffset) 
        {
            StringBuilder resArea = new StringBuilder();
            StringBuilder PacketBuffer = new StringBuilder();
            FixedTable TaskTable = new FixedTable();

            int NumTasks = 0;
            int NumButtons = 0;

            // Подсчитываем число кнопок и их задач
            foreach (IApplicationButton btn in _appl.ApplicationButtons)
            {
                // Every multiple button is counted; there is no default-button exclusion.
                if (btn.IsMultipleButton)
                {
                    NumTasks += btn.TaskOnPress.Count;
                    NumTasks += btn.TaskOnRelease.Count;
                    NumButtons++;
                }
            }
            ICompilableCharactersInfo characters = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            // One base offset serves all task lists: area start plus 10 bytes per record plus the
            // 4-byte header. With offset 120 and 2 buttons, task data starts at 144.
            int taskAreaOffset = (int)TableOffset + (NumButtons * 10 + 4);
            foreach (IApplicationButton btn in _appl.ApplicationButtons)
            {
                if (btn.IsMultipleButton)
                {
                    // Заполняем буфер кнопки
                    foreach (IButton btnCom in btn.Buttons)
                    {
                        int code = (btnCom as IFirmwareItem).FirmwareCode;
                        PacketBuffer.Append( characters.ToHex( code, 2 ) );
                    }
                    // A two-key button is padded with 00 so the record keeps three key slots and
                    // stays 10 bytes long.
                    if (btn.Buttons.Count == 2)
                    {
                        PacketBuffer.Append("00");
                    }
                    // Zero stands where the single-button record holds the fixed-task code.
                    PacketBuffer.Append("00");
                    PacketBuffer.Append( characters.ToHex( btn.PasswordLevel.Id, 2 ) ); 

                    long flags = (btn.Autorepeat ? 1 : 0) * 0x80 + btn.TaskOnPress.Count * 0x20 +
                        btn.TaskOnRelease.Count * 0x08;

                    PacketBuffer.Append( characters.ToHex( flags, 2 ) );

                    string tasksOnPress = _buildButtonTasksAreas(btn.TaskOnPress, ref TaskTable, taskAreaOffset);
                    PacketBuffer.Append(tasksOnPress);

                    string tasksOnRelease = _buildButtonTasksAreas(btn.TaskOnRelease, ref TaskTable, taskAreaOffset);
                    PacketBuffer.Append(tasksOnRelease);
                }
            }
            PacketBuffer.Append(TaskTable.TableStream.ToString());

            if (PacketBuffer.Length > 0)
            {
                resArea.Append( characters.ToHex( 0x17, 2 ) );
                resArea.Append( characters.ToHex( NumButtons, 2 ) );
                resArea.Append( characters.ToHex( NumTasks, 2 ) );
                resArea.Append("00");
                resArea.Append(PacketBuffer.ToString());

                _container.SetArea(eDBTableType.MultiButtonArea, resArea);
            }
            return resArea;
        }

        /// <summary>
        /// Заполнение таблицы задач кнопки
        /// </summary>
        /// <param name="tasks">Collection of task on press for button</param>
        /// <param name="buttonTable">Reference to fixed table filled with button tasks</param>
        /// <param name="tableOffset">Сurrent packet offset ( required by link-pointers)</param>
        /// <returns>Ссылка на задачи в таблице или "FFFF", если задач нет</returns>
        private string _buildButtonTasksAreas(IEnumerable<IApplicationTask> tasks, ref FixedTable buttonTable, int tableOffset)
        {
            StringBuilder StreamBuffer = new StringBuilder();
            foreach (IApplicationTask task in tasks)
            {
                // Fixed tasks never become bytecode; the remaining tasks are joined into one
                // packet for the list.
                if (!task.Task.IsFixedTask)
                {
                    string taskPacket = this._buildTask(task);
                    StreamBuffer.Append(taskPacket);
                }
            }
            // FFFF marks a list with no compiled tasks, including one that held only fixed tasks.
            string res = "FFFF";

            string packet = StreamBuffer.ToString();
            if (packet.Length > 0)
            {
                // The packet is stored in the shared task table, and what Add returns goes into
                // the button record as the pointer to this list.
                res = buttonTable.Add(packet, tableOffset, false);
            }

            return res;
        }

        /// <summary>
        /// Checks whether the button holds only the default fixed task and is not written
        /// </summary>
        private bool _isDefaultButton(IApplicationButton btn)
        {
            // Decides from the first fixed press task only. The button is default when that task's
            // code is 0, it is the only press task, and there is at most one release task. A
            // button with no fixed press task is never default.
            foreach (IApplicationTask task in btn.TaskOnPress)
            {
                if (task.Task.IsFixedTask)
                {
                    return ((task.Task as IFirmwareTask).FirmwareCode == 0)
                        && (btn.TaskOnPress.Count <= 1) && (btn.TaskOnRelease.Count <= 1);
                }
            }
            return false;
        }

        /// <summary>
        /// Compile Task
        /// </summary>
        /// <param name="task">Compilable task</param>
        /// <returns>Bytecode of task</returns>
        private string _buildTask(IApplicationTask task)
        {
            // The first byte is the firmware code times 8 plus the type code: code 3 with type 2
            // gives 26, written as 1A.
            int byte1 = (((task.Task as IFirmwareTask).FirmwareCode) * 8)
                + ((int)(task.Task as IFirmwareTask).FirmwareTypeCode);
            ICompilableCharactersInfo characters = _appl.Display.CharactersInfo as ICompilableCharactersInfo;
            StringBuilder taskBytecode = new StringBuilder();            
            taskBytecode.Append( characters.ToHex( byte1, 2 ) );

            // The second byte depends on the target: 00 for a node number, the page index for a
            // page, and for an object the index of this application task item itself. Other target
            // types add no byte.
            switch (task.Task.TargetType)
            {
                case TargetTypeEnum.NodeNumber:
                    taskBytecode.Append("00");
                    break;
                case TargetTypeEnum.PageId:
                    taskBytecode.Append( characters.ToHex( ((IDisplayCompilableItem)(task.Target as ICompilablePage)).Index, 2 ) );
                    break;
                case TargetTypeEnum.Object:
                    string res = characters.ToHex( (task as IDisplayCompilableItem).Index, 2 );
                    taskBytecode.Append( res );
                    break;
            }
            // Validation time follows as four hex digits, two bytes.
            taskBytecode.Append( characters.ToHex( task.ValidationTime, 4 ) );

            return taskBytecode.ToString();
        }

        /// <summary>
        /// Creates log in textual format
        /// </summary>
        /// <returns>Logging result in string format</returns>
        private StringBuilder _getTextualLog()
        {
            StringBuilder log;
            // Lengths are shown in bytes, half the hex length. The areas are read back from the
            // shared table, so the log shows what the last Compile stored.
            if (_logEnabled)
            {
                log = new StringBuilder();                
                log.AppendLine();
                string btnTable = _container.GetArea(eDBTableType.ButtonArea).ToString();
                log.AppendLine("Buttons Area (" + btnTable.Length / 2 + ") = " + btnTable);
                log.AppendLine();
                string mtnTable = _container.GetArea(eDBTableType.MultiButtonArea).ToString();
                log.AppendLine("Multiple Buttons Area (" + mtnTable.Length / 2 + ") = " + mtnTable);
            }
            else
            {
                log = new StringBuilder("Buttons Area Logger not enabled");
            }
            return log;
        }

        /// <summary>
        /// Creates log in XML format
        /// </summary>
        /// <returns>Logging result in XML-arguments</returns>
        private StringBuilder _getXMLLog()
        {
            StringBuilder log;
            if (_logEnabled)
            {
                // Each area becomes one Area element carrying its type, its byte length and its
                // hex contents.
                log = new StringBuilder();
                string btnTable =_container.GetArea(eDBTableType.ButtonArea).ToString();
                log.AppendLine("<Area Type='" + eDBTableType.ButtonArea + "' Length='" +
                    btnTable.Length / 2 + "'>" + btnTable + "</Area>");

                string mtnTable = _container.GetArea(eDBTableType.MultiButtonArea).ToString();
                log.AppendLine("<Area Type='" + eDBTableType.MultiButtonArea + "' Length='" +
                    mtnTable.Length / 2 + "'>" + mtnTable + "</Area>");
            }
            else
            {
                log = new StringBuilder("<!-- Buttons Area Logger not enabled -->");
            }
            return log;
        }

        #endregion
    }
}
