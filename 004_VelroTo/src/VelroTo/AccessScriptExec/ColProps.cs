/*
 * Describes one column for MakeTable or AddColumn: name, type, flags.
 */
using ADOX;

namespace VelroTo.AccessScriptExec;

public class ColProps
{
    public string ColName;

    public DataTypeEnum DataType;

    public bool IsAutoNumber;

    public bool IsPrimaryKey;
}
