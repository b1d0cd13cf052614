// Stand-in for the GeoServer (another program, not in this repository): the data file it answers from
// (Data/GeoServer.xml), read with XmlSerializer.
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;

namespace GeoServer
{
    [XmlRoot("GeoServer")]
    public class GeoServerData
    {
        [XmlAttribute] public string SoftwareVersion { get; set; }
        [XmlAttribute] public string RequiredClientVersion { get; set; }
        /// <summary>The folder of client files served as the required client version, relative to the data file.</summary>
        [XmlAttribute] public string ClientFolder { get; set; }

        [XmlArray("Users"), XmlArrayItem("User")] public List<UserData> Users { get; set; } = new List<UserData>();
        [XmlArray("Projects"), XmlArrayItem("Project")] public List<ProjectData> Projects { get; set; } = new List<ProjectData>();

        public static GeoServerData Load(string path)
        {
            using (var stream = File.OpenRead(path))
            {
                return (GeoServerData)new XmlSerializer(typeof(GeoServerData)).Deserialize(stream);
            }
        }

        public UserData FindUser(string userName) =>
            Users.FirstOrDefault(x => string.Equals(x.UserName, userName, System.StringComparison.OrdinalIgnoreCase));
    }

    public class UserData
    {
        [XmlAttribute] public string UserName { get; set; }
        [XmlAttribute] public string FirstName { get; set; }
        [XmlAttribute] public string LastName { get; set; }
        [XmlAttribute] public string PasswordHash { get; set; }
    }

    public class ProjectData
    {
        [XmlAttribute] public long ID { get; set; }
        [XmlAttribute] public string GUID { get; set; }
        [XmlAttribute] public string Name { get; set; }

        /// <summary>The users who may see the project.</summary>
        [XmlElement("Member")] public List<UserRef> Members { get; set; } = new List<UserRef>();
        [XmlElement("Connected")] public List<UserRef> ConnectedUsers { get; set; } = new List<UserRef>();
        [XmlElement("Alarm")] public List<AlarmData> ActiveAlarms { get; set; } = new List<AlarmData>();
        [XmlElement("SmartSearch")] public List<SmartSearchData> SmartSearches { get; set; } = new List<SmartSearchData>();

        public bool HasMember(string userName) =>
            Members.Any(x => string.Equals(x.UserName, userName, System.StringComparison.OrdinalIgnoreCase));
    }

    public class UserRef
    {
        [XmlAttribute] public string UserName { get; set; }
    }

    public class AlarmData
    {
        [XmlAttribute] public string Info { get; set; }
        [XmlAttribute] public int Level { get; set; }
        [XmlAttribute] public string LevelName { get; set; }
        [XmlAttribute] public string Color { get; set; }
    }

    public class SmartSearchData
    {
        [XmlAttribute] public long ID { get; set; }
        [XmlAttribute] public string Name { get; set; }
        [XmlElement("Result")] public List<SmartSearchResult> Results { get; set; } = new List<SmartSearchResult>();
    }

    public class SmartSearchResult
    {
        /// <summary>The results type, e.g. "Sensors".</summary>
        [XmlAttribute] public string Type { get; set; }
        [XmlAttribute] public string Name { get; set; }
    }
}
