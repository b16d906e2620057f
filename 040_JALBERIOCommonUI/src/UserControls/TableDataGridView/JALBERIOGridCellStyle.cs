namespace JALBERIO.Common.UI.UserControls.TableDataGridView
{
    /// <summary>
    /// Clase que representa el estilo de una celda perteneciente a una columna del control <see cref="TableDataGridView"/>
    /// El estilo de la celda contempla la posibilidad de indicar si su contenido es de sólo lectura.
    /// </summary>
    public class JALBERIOGridCellStyle : System.Windows.Forms.DataGridViewCellStyle
    {
        private bool _readOnly;

        /// <summary>
        /// Nuevo constructor de la clase <see cref="JALBERIOGridCellStyle"/>
        /// </summary>
        public JALBERIOGridCellStyle()
            : base()
        { 
        }

        /// <summary>
        /// Constructor de la clase <see cref="JALBERIOGridCellStyle"/> que toma todas las 
        /// propiedades necesarias para visualizar la celda desde un objeto que contiene 
        /// el estilo de visualización de la celda.
        /// </summary>
        /// <param name="style"></param>
        public JALBERIOGridCellStyle(JALBERIOGridCellStyle style)
            : base(style)
        {
            // The base copy constructor copies only DataGridViewCellStyle properties, so the
            // read-only flag is copied here. style must not be null.
            _readOnly = style._readOnly; 
        }

        /// <summary>
        /// Indica si la celda permite se puede modificar el valor visualizado (true) o no (false).
        /// </summary>
        public bool ReadOnly
        {
            get
            {
                return _readOnly;
            }
            set
            {
                _readOnly = value;
            }
        }
    }
}
