/*
 * Looks up a time zone id in an XML file beside the assembly and appends its offset and start-date
 * attributes to an object instance. ManageTimeZoneEdit scans the file forward-only for an "id"
 * element whose text matches, then reads on until "dateDST", turning offsets into Int16 values and
 * dates into five-byte structs through CreateTimeStartAttribute. If no id matches, nothing is
 * appended.
 */
using System;
using System.IO;
using System.Xml;

using SolreTra.Garvevex.DataAccess;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.GarvevexIII.Constants;


namespace SolreTra.Garvevex
{
    public class DeviceTimeZoneHelper
    {
        public static void ManageTimeZoneEdit(string idVal, ObjectInstance objToWrite)
        {
            string strMapFile = typeof(DeviceTimeZoneHelper).Assembly.Location;
            string strMapFileDir = Path.GetDirectoryName(strMapFile);
            // The path is built with a backslash separator, and the file is expected in the same
            // directory as this assembly.
            XmlTextReader reader = new XmlTextReader(strMapFileDir + "\\jctimezone.xml");
            // With no resolver, external references in the file are not resolved.
            reader.XmlResolver = null;
            while (reader.Read())
            {
                if (reader.NodeType == XmlNodeType.Element && reader.Name.Equals("id"))
                {
                    // Moves into the element's content, so the text node holding the id value can
                    // be compared.
                    reader.Read();
                    if (reader.NodeType == XmlNodeType.Text && reader.Value.Equals(idVal))
                    {
                        AttributeInstance offsetAttr = null;
                        AttributeInstance offsetStdAttr = null;
                        AttributeInstance offsetDSTAttr = null;
                        AttributeInstance dateStdAttr = null;
                        AttributeInstance dateDSTAttr = null;

                        // Elements are matched by name alone until "dateDST" or end of file, so
                        // any of the five that never appears leaves a null in the appended array.
                        while (reader.Read())
                        {
                            if (reader.NodeType == XmlNodeType.Element && reader.Name.Equals("offset"))
                            {
                                reader.Read();
                                offsetAttr = new AttributeInstance(ClassAttr.ATTR_OFFSET, Convert.ToInt16(reader.Value));
                            }

                            if (reader.NodeType == XmlNodeType.Element && reader.Name.Equals("offsetSTD"))
                            {
                                reader.Read();
                                offsetStdAttr = new AttributeInstance(ClassAttr.ATTR_OFFSET_STD, Convert.ToInt16(reader.Value));
                            }

                            if (reader.NodeType == XmlNodeType.Element && reader.Name.Equals("offsetDST"))
                            {
                                reader.Read();
                                offsetDSTAttr = new AttributeInstance(ClassAttr.ATTR_OFFSET_DST, Convert.ToInt16(reader.Value));
                            }

                            if (reader.NodeType == XmlNodeType.Element && reader.Name.Equals("dateSTD"))
                            {
                                reader.Read();
                                dateStdAttr = CreateTimeStartAttribute(ClassAttr.ATTR_DATE_STD, reader.Value);
                            }

                            if (reader.NodeType == XmlNodeType.Element && reader.Name.Equals("dateDST"))
                            {
                                reader.Read();
                                dateDSTAttr = CreateTimeStartAttribute(ClassAttr.ATTR_DATE_DST, reader.Value);
                                // Only "dateDST" ends the scan, so it must come after the other
                                // four elements in the entry.
                                break;
                            }

                        }
                        
                        objToWrite.AppendAttributes(new AttributeInstance[] {  offsetAttr, 
                                                                                offsetStdAttr, 
                                                                                offsetDSTAttr, 
                                                                                dateStdAttr, 
                                                                                dateDSTAttr});

                        // Returns on the first matching id, so any later duplicate entries are
                        // ignored.
                        return;
                    }
                }
            }
        }

        private static AttributeInstance CreateTimeStartAttribute(ClassAttr id, string value)
        {
            // Expects "a/b/c/d h:m"; for "x/3/2/0 2:30" the bytes are 3, 2, 0, 2, 30, and the
            // first day part is skipped. A missing part throws IndexOutOfRangeException, and a
            // value outside 0–255 throws OverflowException.
            string[] daySpaceTime = value.Split(new char[] {' '});
            string[] dayList = daySpaceTime[0].Split(new char[] { '/' });
            string[] time = daySpaceTime[1].Split(new char[] { ':' });

            // Sized for exactly the five bytes added below.
            GarvevexStruct retVal = new GarvevexStruct(5);

            retVal.Add(Convert.ToByte(dayList[1]));
            retVal.Add(Convert.ToByte(dayList[2]));
            retVal.Add(Convert.ToByte(dayList[3]));

            retVal.Add(Convert.ToByte(time[0]));
            retVal.Add(Convert.ToByte(time[1]));
            
            return new AttributeInstance(id, retVal);
        }
    }
}
