/*
 * Keeps one XmlSerializer per type and default namespace in a static table whose entries are never
 * removed, so repeated calls reuse the same instance.
 */
using System;
using System.Collections;
using System.Xml.Serialization;

public class XmlSerializerCache 
{
    private static Hashtable table;

    static XmlSerializerCache() 
    {
        table = new Hashtable();
    }

    private XmlSerializerCache() {}

    public static XmlSerializer GetXmlSerializer(Type type, string defaultNamespace) 
{
        if (type == null) 
{
            throw new ArgumentNullException("type");
        }
        // The lock makes lookup and insert one step, so concurrent callers get the same
        // serializer. A null or empty namespace shares one key: MMSMessage with null maps to
        // MMSMessage#.
        lock (table.SyncRoot) 
{
            string key;
            if (defaultNamespace == null || defaultNamespace.Length == 0) 
{
                key = type.FullName + "#";
            } 
else {
                key = type.FullName + "#" + defaultNamespace;
            }
            object ser = table[key];
            if (ser == null) 
{
                ser = new XmlSerializer(type, defaultNamespace);
                table.Add(key, ser);
            }
            return ser as XmlSerializer;
        }
    }
}
