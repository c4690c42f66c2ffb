/*
 * Saves and loads PMMessageCollection, MMSMessage and Lid objects as XML files, each through a
 * serializer taken from XmlSerializerCache for its type with the same namespace. The save methods
 * that take a path create the missing folder first and then overwrite any existing file. The
 * MMSMessage save instead writes to a file name built from a timestamp. The load methods open an
 * existing file and return the deserialized object, cast with as.
 */
using System;
using System.IO;
using System.Xml.Serialization;

public class XmlLoadSave
{
    public XmlLoadSave()
    {
    }

    #region Output

    /// <summary>
    /// Computed once, when the class is first initialized, so every call to SaveMessage(MMSMessage)
    /// in one process reuses this same name and overwrites the previous file.
    /// </summary>
    private static string  timestamp=DateTime.Now.Ticks.ToString();
    public static void SaveMessage(PMMessageCollection mms, String filePath)
    {
        String folderpath = Path.GetDirectoryName(filePath);


        DirectoryInfo theFolder = new DirectoryInfo(folderpath);
        if (!theFolder.Exists)
        {
            theFolder.Create();
        }

        // FileMode.Create truncates an existing file, so the collection replaces the file's old
        // contents entirely.
        using (FileStream writer = new FileStream(filePath, FileMode.Create, FileAccess.ReadWrite))
        {
            XmlSerializer serializer = XmlSerializerCache.GetXmlSerializer(typeof(PMMessageCollection), "http://tempuri.org/");
            serializer.Serialize(writer, mms);
        }
    }
    public static string SaveMessage(MMSMessage mms)
    {
        // A relative name, so the file lands in the current working directory; the returned path
        // lets the caller find it.
        string path = timestamp+".xml";
        using (FileStream writer = new FileStream(path, FileMode.Create, FileAccess.ReadWrite))
        {
            XmlSerializer serializer = XmlSerializerCache.GetXmlSerializer(typeof(MMSMessage), "http://tempuri.org/");
            serializer.Serialize(writer, mms);
            return path;
        }
    }
    #endregion

    #region Input

    public static PMMessageCollection LoadPMMessage(String filePath)
    {
        using (FileStream reader = new FileStream(filePath, FileMode.Open, FileAccess.Read))
        {
            XmlSerializer serializer = XmlSerializerCache.GetXmlSerializer(typeof(PMMessageCollection), "http://tempuri.org/");
            // If deserialization throws, it tries once more on the same stream, and if that also
            // throws, returns an empty collection, so a parse error never reaches the caller; a
            // file that cannot be opened still throws.
            try
            {
                return serializer.Deserialize(reader) as PMMessageCollection;
            }
            catch
            {
                try
                {
                    return serializer.Deserialize(reader) as PMMessageCollection;
                }
                catch
                {
                    return new PMMessageCollection();
                }
            }
        }
    }

    public static MMSMessage LoadMessage(String filePath)
    {
        using (FileStream reader = new FileStream(filePath, FileMode.Open, FileAccess.Read))
        {
            XmlSerializer serializer = XmlSerializerCache.GetXmlSerializer(typeof(MMSMessage), "http://tempuri.org/");
            return serializer.Deserialize(reader) as MMSMessage;
        }
    }


    public static Lid LoadLid(String filePath)
    {
        using (FileStream reader = new FileStream(filePath, FileMode.Open, FileAccess.Read))
        {
            XmlSerializer serializer = XmlSerializerCache.GetXmlSerializer(typeof(Lid), "http://tempuri.org/");
            return serializer.Deserialize(reader) as Lid;
            
        }
    }
    public static void SaveMessage(Lid lid, String filePath)
    {
        string folderpath=Path.GetDirectoryName(filePath);

        DirectoryInfo theFolder = new DirectoryInfo(folderpath);
        if (!theFolder.Exists)
        {
            theFolder.Create();
        }

        using (FileStream writer = new FileStream(filePath, FileMode.Create, FileAccess.ReadWrite))
        {
            XmlSerializer serializer = XmlSerializerCache.GetXmlSerializer(typeof(Lid), "http://tempuri.org/");
            serializer.Serialize(writer, lid);
        }
    }

    #endregion
}
