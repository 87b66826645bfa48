using System;
using System.Data;

namespace actual_nyugta
{
    /// <summary>
    /// Describes one stored-procedure parameter; HandleMicraEcoMax.sql_param_create fills the lists
    /// and dt_micra.Sql_param_tolt turns each entry into a SqlParameter.
    /// </summary>
    public class Sql_param
    {
        public ParameterDirection Direction;
        public SqlDbType DbType;
        public String ParameterName;
        public String SourceColumn;
        public int Size;
    }
}
