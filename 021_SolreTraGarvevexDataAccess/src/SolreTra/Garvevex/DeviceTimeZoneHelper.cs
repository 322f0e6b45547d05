/*
 * Fills a device object's time zone attributes from the jctimezone.xml file beside this assembly.
 * ManageTimeZoneEdit reads through the file for the id element whose text matches the given zone
 * id. It turns the offset and start-date elements that follow into attribute instances, and
 * CreateTimeStartAttribute packs each start date into a five-byte struct. All five attributes are
 * appended to the object in one call, and if no id matches, the object is left unchanged.
 */
using SolreTra.Garvevex.DataAccess;
using SolreTra.Garvevex.DataAccess.DataTypes;
using SolreTra.GarvevexIII.Constants;
using System;
using System.IO;
using System.Reflection;
using System.Xml;

namespace SolreTra.Garvevex
{
    public class DeviceTimeZoneHelper
    {
        public static void ManageTimeZoneEdit(string idVal, ObjectInstance objToWrite)
        {
            // The XML file is looked up in the folder this assembly was loaded from.
            string timeZoneLocation = typeof(DeviceTimeZoneHelper).Assembly.Location;
            string folderPath = Path.GetDirectoryName(timeZoneLocation);
            XmlTextReader mtReader = new XmlTextReader(folderPath + @"\jctimezone.xml");
            // With no resolver, external resources referenced by the file, such as DTDs, are not
            // fetched.
            mtReader.XmlResolver = null;

            AttributeInstance offset = null;
            AttributeInstance offset1 = null;
            AttributeInstance offset2 = null;
            AttributeInstance offset3 = null;
            AttributeInstance offset4 = null;
            while (mtReader.Read())
            {
                if (mtReader.NodeType == XmlNodeType.Element && mtReader.Name.Equals("id"))
                {
                    // Steps from the id element onto its content, so an empty id element yields no
                    // Text node and is skipped.
                    mtReader.Read();
                    if (mtReader.NodeType == XmlNodeType.Text)
                    {
                        string zoneID = mtReader.Value;
                        if (zoneID.Equals(idVal) == true)
                        {
                            // Values come from elements after the matched id, in document order,
                            // up to the first dateDST element.
                            while (mtReader.Read())
                            {
                                if (mtReader.NodeType == XmlNodeType.Element && mtReader.Name.Equals("offset"))
                                {
                                    mtReader.Read();
                                    offset = new AttributeInstance(ClassAttr.Device_TimeZoneOffset, Convert.ToInt16(mtReader.Value));
                                }

                                if (mtReader.NodeType == XmlNodeType.Element && mtReader.Name.Equals("offsetSTD"))
                                {
                                    mtReader.Read();
                                    offset1 = new AttributeInstance(ClassAttr.Device_TimeZoneUtcOffsetSTD, Convert.ToInt16(mtReader.Value));
                                }

                                if (mtReader.NodeType == XmlNodeType.Element && mtReader.Name.Equals("offsetDST"))
                                {
                                    mtReader.Read();
                                    offset2 = new AttributeInstance(ClassAttr.Device_TimeZoneUtcOffsetDST, Convert.ToInt16(mtReader.Value));
                                }

                                if (mtReader.NodeType == XmlNodeType.Element && mtReader.Name.Equals("dateSTD"))
                                {
                                    mtReader.Read();
                                    offset3 = CreateTimeStartAttribute(ClassAttr.Device_TimeZoneStdStart, mtReader.Value);
                                }

                                if (mtReader.NodeType == XmlNodeType.Element && mtReader.Name.Equals("dateDST"))
                                {
                                    mtReader.Read();
                                    offset4 = CreateTimeStartAttribute(ClassAttr.Device_TimeZoneDstStart, mtReader.Value);
                                    break;
                                }

                            }
                            // Any of the five elements not met before the loop ends is passed as
                            // null.
                            objToWrite.AppendAttributes(offset, offset1, offset2, offset3, offset4);
                            // Stops the outer scan once the first matching zone has been handled.
                            break;
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Expects a date and a time separated by a space; a value without a space or with fewer
        /// than four slash-separated date parts throws IndexOutOfRangeException.
        /// </summary>
        static AttributeInstance CreateTimeStartAttribute(ClassAttr id, string value)
        {
            string[] dateString = value.Split(' ');
            string[] dateValues = dateString[0].Split('/');
            string[] timeValues = dateString[1].Split(':'); //hh:mm:ss  

            GarvevexStruct timeStruct = new GarvevexStruct(5);
            // The first slash-separated part is skipped; for "x/15/95/3 02:00:00" the bytes become
            // 15, 95, 3, 2, 0.
            timeStruct.Add(Convert.ToByte(dateValues[1])); //dd */
            timeStruct.Add(Convert.ToByte(dateValues[2])); //yy (year since 1900) */
            timeStruct.Add(Convert.ToByte(dateValues[3])); //mm */
            // Seconds are dropped, and Convert.ToByte throws on any part above 255 or not numeric.
            timeStruct.Add(Convert.ToByte(timeValues[0])); //hh */
            timeStruct.Add(Convert.ToByte(timeValues[1])); // mm */
            return new AttributeInstance(id, timeStruct);

        }
    }
}
