/*
 * Updates the schema and area-code data of one named Access database. The first argument picks
 * both the folder under the common application data folder and the file name. If the database
 * opens, the Recording and CallRecording tables are created when missing, Gender and Age are added
 * to Call, and the Swiss area codes are rewritten when the stored version is below 2.0.3.
 */
using System;
using System.Collections.Generic;
using System.IO;

using ADOX;

namespace VelroTo.AccessScriptExec;

internal class Program
{
    private static void Main(string[] args)
    {
        // Only the comparison is trimmed and lowercased; the folder and file names use args[0]
        // exactly as given.
        var text = args[0].ToLower().Trim() == "solo" ? "PhoneBOX " : string.Empty;
        // Example: "Solo" gives the folder VelroTo\PhoneBOX Solo under the common application data
        // folder, holding Solo.accdb.
        var path = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), $"VelroTo\\{text}{args[0]}\\");
        var path2 = $"{path}\\";
        // The data source is path2 followed by args[0] and ".accdb", opened through the ACE OLE DB
        // 12.0 provider with a database password.
        var connStr = $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={path2}{$"{args[0]}.accdb"};Persist Security Info=True;Jet OLEDB:Database Password={"<database-password>"};";
        MSAccessControl accessControl;
        try
        {
            // If the database can't be opened, the program exits quietly and changes nothing.
            accessControl = new MSAccessControl(connStr);
        }
        catch
        {
            return;
        }

        List<ColProps> list2;
        var list = new List<ColProps>
        {
            new()
            {
                ColName = "RecordingGuid",
                DataType = DataTypeEnum.adGUID,
                IsAutoNumber = true,
                IsPrimaryKey = true
            },
            new()
            {
                ColName = "RecordingTime",
                DataType = DataTypeEnum.adDate,
                IsAutoNumber = false,
                IsPrimaryKey = false
            },
            new()
            {
                ColName = "RecordingLength",
                DataType = DataTypeEnum.adSmallInt,
                IsAutoNumber = false,
                IsPrimaryKey = false
            },
            new()
            {
                ColName = "BitRate",
                DataType = DataTypeEnum.adSmallInt,
                IsAutoNumber = false,
                IsPrimaryKey = false
            },
            new()
            {
                ColName = "SampleRate",
                DataType = DataTypeEnum.adInteger,
                IsAutoNumber = false,
                IsPrimaryKey = false
            },
            new()
            {
                ColName = "Channels",
                DataType = DataTypeEnum.adSmallInt,
                IsAutoNumber = false,
                IsPrimaryKey = false
            }
        };
        list2 = list;
        // An existing Recording table is left as it is, so running again is a no-op for it.
        accessControl.MakeTable("Recording", list2);
        var list3 = new List<ColProps>
        {
            new()
            {
                // Both GUIDs are flagged, so a pair, not either GUID alone, identifies a
                // CallRecording row.
                ColName = "CallGuid",
                DataType = DataTypeEnum.adGUID,
                IsAutoNumber = false,
                IsPrimaryKey = true
            },
            new()
            {
                ColName = "RecordingGuid",
                DataType = DataTypeEnum.adGUID,
                IsAutoNumber = false,
                IsPrimaryKey = true
            }
        };
        list2 = list3;
        accessControl.MakeTable("CallRecording", list2);
        // Call must already exist; AddColumn's table lookup throws otherwise, and nothing here
        // catches it.
        accessControl.AddColumn("Call", new ColProps
        {
            ColName = "Gender",
            DataType = DataTypeEnum.adSmallInt,
            IsAutoNumber = false,
            IsPrimaryKey = false
        });
        accessControl.AddColumn("Call", new ColProps
        {
            ColName = "Age",
            DataType = DataTypeEnum.adSmallInt,
            IsAutoNumber = false,
            IsPrimaryKey = false
        });
        // The version string matches the one UpdateAreaCodesTo203 writes, so after a complete
        // update this check returns false.
        if (accessControl.NeedToUpdateAreaCodes("2.0.3"))
        {
            accessControl.UpdateAreaCodesTo203();
        }
    }
}
