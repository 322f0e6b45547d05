/*
 * Converts between a DataSet and an XML rowset format, and holds small helpers for parameter
 * DataSets and SQL text. LoadDSFromADOXML reads the s:AttributeType entries of the schema section
 * into typed columns of one new table. It then reads every z:row under rs:data into rows, parsing
 * each attribute value into its column's type. DStoADOXML goes the other way: it writes a root
 * element and a schema built from the first table's columns. It then runs the DataSet's own
 * WriteXml output through an XSLT that turns each row into a z:row. The two GetDataType overloads
 * translate between CLR types and the type names used in the schema.
 */
using System;
using System.Data;
using Jalberio = SolreTra.Garvevex.DataAccess;

namespace SolreTra.Garvevex.DataAccess.Fdb.LocalRequests
{
  /// <summary>
  /// Static helper functions for the generic ADO.NET queries

  /// </summary>
  public class AdoQuerySupport
  {
    /// <summary>
    /// Null or empty input returns null. Otherwise the result is a DataSet with one table whose
    /// columns and rows come from the XML, and any failure is rethrown as an ApplicationException
    /// that keeps the inner exception.
    /// </summary>
    public static System.Data.DataSet LoadDSFromADOXML(string xml)
    {
      System.Data.DataSet ds = null;

      if (!string.IsNullOrEmpty(xml))
      {
        try
        {
          ds = new System.Data.DataSet();
          System.Data.DataTable dt = ds.Tables.Add();

          // load the xml as XmlDocument object
          System.Xml.XmlDocument document = new System.Xml.XmlDocument();
          // With no resolver, loading does not fetch external DTDs or entities that the input
          // refers to.
          document.XmlResolver = null;

          try
          {
            document.LoadXml(xml);
          }
          catch (Exception)
          {
          }

          // get the node list of Schema 
          System.Xml.XmlNode rootNode = document.FirstChild;
          // XPath prefixes only work through this manager, so the prefixes "s", "rs" and "z" must
          // be bound to the same namespace URIs as the input, whatever prefixes the input itself
          // uses.
          System.Xml.XmlNamespaceManager manager = new System.Xml.XmlNamespaceManager(document.NameTable);
          manager.AddNamespace("s", "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882");
          // The descendant axis finds AttributeType elements at any depth below the first child,
          // and each one becomes a column in document order.
          System.Xml.XmlNodeList nodeKeylist = rootNode.SelectNodes("descendant::s:AttributeType", manager);

          // go thru the schema node, find all rows and build columns for data table
          foreach (System.Xml.XmlNode node in nodeKeylist)
          {
            // The column is added before its name is known, so an AttributeType with no name
            // attribute keeps the default name the collection assigns.
            System.Data.DataColumn col = dt.Columns.Add();

            // find key attribute
            for (int attribpos = 0; attribpos < node.Attributes.Count; attribpos++)
            {
              // Attribute names are compared in lower case, so "Name" and "NAME" both match, and
              // the first match wins.
              if (node.Attributes.Item(attribpos).Name.ToLower() == "name")
              {
                col.ColumnName = node.Attributes.Item(attribpos).Value.Trim();
                break;
              }
            }

            // find node that has datatype
            System.Xml.XmlNodeList typenodelist = node.SelectNodes("descendant::s:datatype", manager);
            foreach (System.Xml.XmlNode typenode in typenodelist)
            {
              for (int attribpos = 0; attribpos < typenode.Attributes.Count; attribpos++)
              {
                // Attribute Name includes the prefix, so this matches only when the document
                // writes the type attribute with the literal prefix "dt".
                if (typenode.Attributes.Item(attribpos).Name.ToLower() == "dt:type")
                {
                  // An unrecognised type name yields null, and the column keeps its default type,
                  // string.
                  Type columnvalueClrType = GetDataType(typenode.Attributes.Item(attribpos).Value.Trim());
                  if (columnvalueClrType != null)
                    col.DataType = columnvalueClrType;
                  break;
                }
              }

              // when the datatype is "String", there is a maxLength attribute to tell the default length in XML
              if (col.DataType == typeof(string))
              {
                for (int attribpos = 0; attribpos < typenode.Attributes.Count; attribpos++)
                {
                  if (typenode.Attributes.Item(attribpos).Name.ToLower() == "dt:maxlength")
                  {
                    // A maxLength that is not an integer makes Int32.Parse throw, and the outer
                    // catch wraps that exception.
                    col.MaxLength = Int32.Parse(typenode.Attributes.Item(attribpos).Value.Trim());
                    break;
                  }
                }
              }
            }
          }

          // Now get all the data in the table
          manager.AddNamespace("rs", "urn:schemas-microsoft-com:rowset");
          manager.AddNamespace("z", "#RowsetSchema");

          // The data section is searched separately from the schema section, so the columns must
          // already exist before any row is read.
          System.Xml.XmlNodeList datainnodelist = rootNode.SelectNodes("descendant::rs:data", manager);

          // iterate thru all the data node untill find the first children element (which is "row")
          foreach (System.Xml.XmlNode node in datainnodelist)
          {
            System.Xml.XmlNodeList rownodelist = node.SelectNodes("descendant::z:row", manager);

            // create each row
            foreach (System.Xml.XmlNode rownode in rownodelist)
            {
              System.Data.DataRow newrow = dt.NewRow();

              // Each attribute of a z:row is treated as a column name and must match a schema
              // column. Attributes that are absent from a row leave that field at its default.
              for (int colpos = 0; colpos < rownode.Attributes.Count; colpos++)
              {
                System.Data.DataColumn col = dt.Columns[rownode.Attributes.Item(colpos).Name.Trim()];
                Type cvClrType = col.DataType;
                string cvValue = rownode.Attributes.Item(colpos).Value.Trim();

                // if it has empty string, we use DBNull
                if (cvValue != string.Empty)
                {

                  // get the type of clr object
                  System.Reflection.MemberInfo getMethod = cvClrType.GetMethod("Parse", new Type[] { typeof(string) });
                  if (getMethod != null)
                  {
                    // When a Parse(string, IFormatProvider) overload exists it is called with the
                    // invariant culture, so "1.5" parses the same way whatever the thread culture
                    // is.
                    object[] parseArgs = cvClrType.GetMethod("Parse", new Type[] { typeof(string), typeof(IFormatProvider) }) != null
                      ? new object[] { cvValue, System.Globalization.CultureInfo.InvariantCulture } : new object[] { cvValue };
                    newrow[col.ColumnName] = cvClrType.InvokeMember("Parse", System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.Public |
                      System.Reflection.BindingFlags.DeclaredOnly | System.Reflection.BindingFlags.IgnoreCase | System.Reflection.BindingFlags.InvokeMethod, null, null, parseArgs);
                  }
                  else
                  {
                    getMethod = cvClrType.GetConstructor(new Type[] { typeof(string) });
                    if (getMethod != null)
                    {
                      newrow[col.ColumnName] = cvClrType.InvokeMember(null, System.Reflection.BindingFlags.DeclaredOnly
                        | System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.Public |
                        System.Reflection.BindingFlags.CreateInstance, null, null, new object[] { cvValue });
                    }
                    else
                      newrow[col.ColumnName] = cvValue;
                  }
                }
              }

              // The row is added only after all its attributes are set, so column constraints are
              // checked against the complete row.
              dt.Rows.Add(newrow);
            }
          }
        }
        catch (Exception ex)
        {
          throw new ApplicationException("LoadDSFromADOXML failed due to possible incorrect XML format. " + ex.Message, ex);
        }
      }
      return ds;
    }

    /// <summary>
    /// Translate a Dataset to ADO.NET XML Schema
    /// </summary>
    public static string DStoADOXML(System.Data.DataSet ds)
    {
      // The output is assembled in a fixed order: the root element is opened, the schema is
      // written, the transformed rows follow, and the root is closed. The whole output is then
      // decoded from the memory stream as UTF-8.
      string adoString;

      System.Xml.XmlWriter xmlWriter = null;
      System.Text.StringBuilder editorStylesheetStringBuilder = new System.Text.StringBuilder();
      // The stylesheet matches the document root and emits one rs:data element. Inside it, each
      // child whose local name equals the tablename parameter becomes a z:row carrying copies of
      // all that child's attributes; child elements are not copied.
      editorStylesheetStringBuilder.Append(@"<?xml version=""1.0"" encoding=""UTF-8""?> ");
      editorStylesheetStringBuilder.Append(@"<xsl:stylesheet xmlns:xsl=""http://www.w3.org/1999/XSL/Transform"" version=""1.0"" xmlns:rs=""urn:schemas-microsoft-com:rowset"" xmlns:z=""#RowsetSchema"">");
      editorStylesheetStringBuilder.Append(@"<xsl:output method=""xml"" indent=""yes""/>");
      editorStylesheetStringBuilder.Append(@"<xsl:param name=""tablename""/>");
      editorStylesheetStringBuilder.Append(@"<xsl:template match=""/*"">");
      editorStylesheetStringBuilder.Append(@"<rs:data>");
      editorStylesheetStringBuilder.Append(@"<xsl:for-each select=""./node()[local-name(.)=$tablename]"">");
      editorStylesheetStringBuilder.Append(@"<z:row>");
      editorStylesheetStringBuilder.Append(@"<xsl:for-each select=""@*"">");
      editorStylesheetStringBuilder.Append(@"<xsl:copy-of select=""."" />");
      editorStylesheetStringBuilder.Append(@"</xsl:for-each>");
      editorStylesheetStringBuilder.Append(@"</z:row>");
      editorStylesheetStringBuilder.Append(@"</xsl:for-each>");
      editorStylesheetStringBuilder.Append(@"</rs:data>");
      editorStylesheetStringBuilder.Append(@"</xsl:template>");
      editorStylesheetStringBuilder.Append(@"</xsl:stylesheet>");

      try
      {
        // Create  XML Writer with MemoryStream
        System.IO.MemoryStream ms = new System.IO.MemoryStream();
        // The encoding is created without a preamble, so the bytes in ms start directly with
        // markup and the decoded string has no leading byte-order character.
        xmlWriter = new System.Xml.XmlTextWriter(ms, new System.Text.UTF8Encoding(false)); //CD.Cloud SQL Browser returns UTF-8 encoded content with BOM -- we need to handle that

        // WriteXMLHeader leaves the root element open; the WriteEndElement after the transform
        // closes it.
        WriteXMLHeader(xmlWriter);
        // Write XSD Schema
        WriteSchemaElement(ds, xmlWriter);

        // Write the rowset element
        System.IO.Stream stream = new System.IO.MemoryStream();
        // This must come after WriteSchemaElement, because WriteSchema switches every column to
        // attribute mapping. Only then does WriteXml emit values as attributes, which is all the
        // stylesheet copies.
        ds.WriteXml(stream, System.Data.XmlWriteMode.IgnoreSchema);

        System.Xml.Xsl.XsltArgumentList paraList = new System.Xml.Xsl.XsltArgumentList();
        // Only the first table is exported, and the stylesheet selects rows by its name.
        paraList.AddParam("tablename", "", ds.Tables[0].TableName);

        // Load data generated from ds.WriteXml
        stream.Position = 0;
        // The stream was just written, so its position is reset to 0 before it is read back.
        System.Xml.XPath.XPathNavigator xpathNavigator = new System.Xml.XPath.XPathDocument(new System.Xml.XmlTextReader(stream)).CreateNavigator();

        // Translate XML document
        System.Xml.Xsl.XslCompiledTransform xslt = new System.Xml.Xsl.XslCompiledTransform();
        System.Xml.XmlReader jobReader = new System.Xml.XmlTextReader(new System.IO.StringReader(editorStylesheetStringBuilder.ToString()));
        xslt.Load(jobReader);
        xslt.Transform(xpathNavigator, paraList, xmlWriter);

        // Closes the root element opened in WriteXMLHeader.
        xmlWriter.WriteEndElement();
        xmlWriter.Flush();

        // Flush all data
        adoString = System.Text.Encoding.UTF8.GetString(ms.ToArray());
      }
      catch (Exception ex)
      {
        throw new ApplicationException("TransformData: " + ex.Message, ex);
      }
      finally
      {
        if (xmlWriter != null) xmlWriter.Close();
      }

      return adoString;
    }

    /// <summary>
    /// Build table valued function sql text.
    /// </summary>
    /// <param name="functionName">Name of the function.</param>
    /// <param name="parameters">The parameters.</param>
    /// <returns></returns>
    public string GetTableFunctionSqlText(string functionName, DataSet parameters)
    {
      // The result is always "SELECT * FROM name(...)". Arguments come from row 0 of the first
      // table, one per column from index 1 onward, and are used only when that row exists and
      // there are more than two columns; otherwise the list is empty, "name()". Example: columns
      // (X, A string, B int, C bool) and row ("x", "O'Neil", 5, true) give "SELECT * FROM
      // fn('O''Neil', 5, 1)".
      string functionText = "SELECT * FROM " + functionName;
      // Parse parameters into comma separated parameters in params
      functionText += "(";

      if (parameters != null && parameters.Tables.Count > 0)
      {
        DataTable dt = parameters.Tables[0];
        if (dt.Rows.Count > 0 && dt.Columns.Count > 2) // third column should be the item id
        {
          for (int i = 1; i < dt.Columns.Count; i++) // item id parameter is always the third column
          {
            string paramName = dt.Columns[i].ColumnName;
            Type type = dt.Columns[i].DataType;
            //text parameters are escaped with single quotes
            if (type != typeof(Boolean))
            {
              string val = dt.Rows[0][paramName].ToString();
              // Non-numeric values such as strings, dates and Guids are quoted, with embedded
              // single quotes doubled. Numeric values are appended as their ToString text.
              if (!IsNumericType(type))
                functionText += "'" + val.Replace("'", "''") + "', ";
              else
                functionText += val + ", ";
            }
            else
            {
              if (((bool)dt.Rows[0][paramName]))
                functionText += 1 + ", ";
              else
                functionText += 0 + ", ";
            }
          }
          //remove trailing comma
          functionText = functionText.Substring(0, functionText.Length - ", ".Length);
        }
      }

      functionText += ")";//close function parameter list

      return functionText;
    }

    /// <summary>
    /// Integer and floating-point type codes count as numeric. Everything else, including Char,
    /// DateTime and Guid, is treated as text by the SQL builder.
    /// </summary>
    private static bool IsNumericType(Type type)
    {
      switch (Type.GetTypeCode(type))
      {
        case TypeCode.Byte:
        case TypeCode.SByte:
        case TypeCode.Int16:
        case TypeCode.UInt16:
        case TypeCode.Int32:
        case TypeCode.UInt32:
        case TypeCode.Int64:
        case TypeCode.UInt64:
        case TypeCode.Single:
        case TypeCode.Double:
        case TypeCode.Decimal:
          return true;
        default:
          return false;
      }
    }

    /// <summary>
    /// MaxLength is set only for string columns, since ADO.NET accepts MaxLength on string columns
    /// only.
    /// </summary>
    private void AddDataColumn(DataTable dt, string name, Type dataType, bool nullable, bool readOnly, int maxLength)
    {
      DataColumn parmCol = dt.Columns.Add(name, dataType);
      parmCol.AllowDBNull = nullable;
      parmCol.ReadOnly = readOnly;
      if (dataType == typeof(string))
        parmCol.MaxLength = maxLength;
    }
    
    /// <summary>
    /// The error is logged at Error level, then written to the "Error" column of row 0 of the
    /// parameter DataSet, creating the DataSet or the row when missing. The DataSet is passed by
    /// ref so the caller receives one created here. An existing DataSet must have an "Error" column
    /// in its first table. AcceptChanges leaves the row Unchanged.
    /// </summary>
    public void SetError(Exception e, string methodName, ref object parameterDS)
    {
      Jalberio.Trace.WriteLine(System.Diagnostics.TraceLevel.Error, e.Message, "FdbRequest", methodName);

      if (parameterDS == null)
        parameterDS = CreateParameterDS();

      DataTable dt = ((DataSet) parameterDS).Tables[0];
      if (dt.Rows.Count == 0)
      {
        DataRow dr = dt.NewRow();
        dt.Rows.Add(dr);
      }
      dt.Rows[0]["Error"] = e.Message;
      dt.AcceptChanges();
    }

    /// <summary>
    /// Builds the minimal parameter DataSet SetError needs: one table with a nullable, writable,
    /// unbounded string column named "Error".
    /// </summary>
    private DataSet CreateParameterDS()
    {
      DataSet ds = new DataSet();
      DataTable table = new DataTable();
      ds.Tables.Add(table);

      AddDataColumn(table, "Error", typeof(string), true, false, int.MaxValue);

      return ds;
    }
    
    /// <summary>
    /// Maps the numeric level to a TraceLevel: 1 gives Error and 2 gives Info. Every other value,
    /// including 0 and negatives, gives Verbose.
    /// </summary>
    private System.Diagnostics.TraceLevel GetSystemTraceLevel(int qsTraceLevel)
    {
      System.Diagnostics.TraceLevel tl;

      if (qsTraceLevel == 1)
        tl = System.Diagnostics.TraceLevel.Error;		//Error
      else if (qsTraceLevel == 2)
        tl = System.Diagnostics.TraceLevel.Info;		//Warning/Default
      else
        tl = System.Diagnostics.TraceLevel.Verbose;	//Info

      return tl;
    }

    /// <summary>
    /// Supplies the maxLength written to the schema when a column has none of its own. Strings are
    /// unbounded, listed types get fixed values, and any unlisted type, such as double or decimal,
    /// gets 0.
    /// </summary>
    private static int GetMaxLength(Type dataType)
    {
      if (dataType == typeof(string))
        return int.MaxValue;
      if (dataType == typeof(long))
        return 8;
      if (dataType == typeof(int))
        return 4;
      if (dataType == typeof(bool))
        return 2;
      if (dataType == typeof(DateTime))
        return 8;
      if (dataType == typeof(Guid))
        return 16;

      return 0;
    }


    /// <summary>
    /// Inverse of the string overload for schema writing. Int16 and Int32 both map to "int", so an
    /// Int16 column is read back as Int32. Unlisted types return null.
    /// </summary>
    private static string GetDataType(Type dataType)
    {
      switch (dataType.ToString())
      {
        case "System.String":
          return "string";
        case "System.Int16":
          return "int";
        case "System.Int32":
          return "int";
        case "System.Int64":
          return "long";
        case "System.Double":
          return "double";
        case "System.Decimal":
          return "decimal";
        case "System.Single":
          return "float";
        case "System.DateTime":
          return "dateTime";
        case "System.Boolean":
          return "boolean";
        case "System.Guid":
          return "uuid";
        default:
          return null;
      }
    }

    private static Type GetDataType(string dtype)
    {
      // Matching is case-insensitive, so "dateTime" from the writer matches "datetime". "single"
      // and "float" both give Single.
      switch (dtype.ToLower())
      {
        case "string":
          return typeof(string);
        case "int":
          return typeof(int);
        case "long":
          return typeof(long);
        case "double":
          return typeof(double);
        case "decimal":
          return typeof(decimal);
        case "single":
        case "float":
          return typeof(Single);
        case "datetime":
          return typeof(System.DateTime);
        case "boolean":
          return typeof(bool);
        case "uuid":
          return typeof(System.Guid);
        default:
          return null;
      }
    }

    /// <summary>
    /// Write the standard xml node
    /// </summary>
    private static void WriteXMLHeader(System.Xml.XmlWriter writer)
    {
      // Standard XML Header
      writer.WriteStartElement("", "xml", "");

      // Write namespaces
      writer.WriteAttributeString("xmlns", "s", null, @"uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882");
      // Declaring all four prefixes on the root lets every nested element and attribute that uses
      // these namespaces keep the short prefixes without redeclaring them.
      writer.WriteAttributeString("xmlns", "dt", null, @"uuid:C2F41010-65B3-11d1-A29F-00AA00C14882");
      writer.WriteAttributeString("xmlns", "rs", null, @"urn:schemas-microsoft-com:rowset");
      writer.WriteAttributeString("xmlns", "z", null, @"#RowsetSchema");
      // Raw line breaks only format the output; the reader locates nodes by XPath and does not
      // depend on them.
      writer.WriteRaw("\r\n");
      writer.Flush();
    }

    /// <summary>
    /// Define ado xml schema Element
    /// </summary>
    private static void WriteSchemaElement(System.Data.DataSet ds, System.Xml.XmlWriter writer)
    {
      // Define schema element
      writer.WriteStartElement("s", "Schema", "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882");
      writer.WriteAttributeString("id", "RowsetSchema");
      writer.WriteRaw("\r\n");

      // Define Schema Type
      writer.WriteStartElement("s", "ElementType", "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882");
      // The ElementType named "row" describes the z:row elements, and the AttributeType entries
      // written by WriteSchema nest inside it.
      writer.WriteAttributeString("name", "", "row");
      writer.WriteAttributeString("content", "", "eltOnly");
      writer.WriteAttributeString("rs", "updatable", @"urn:schemas-microsoft-com:rowset", "true");
      writer.WriteAttributeString("rs", "UpdateResync", @"urn:schemas-microsoft-com:rowset", "13");
      writer.WriteRaw("\r\n");

      WriteSchema(ds, writer);

      // The first call closes ElementType and the second closes Schema. WriteFullEndElement always
      // emits an explicit end tag, even when the element is empty.
      writer.WriteFullEndElement();
      writer.WriteRaw("\r\n");
      writer.WriteFullEndElement();
      writer.WriteRaw("\r\n");
      writer.Flush();
    }

    private static void WriteSchema(System.Data.DataSet ds, System.Xml.XmlWriter writer)
    {
      // pos is declared outside the loop so the catch can report which column failed.
      int pos = 0;

      try
      {
        for (; pos < ds.Tables[0].Columns.Count; pos++)
        {
          System.Data.DataColumn column = ds.Tables[0].Columns[pos];
          // This changes the caller's DataSet. The attribute mapping is what later makes WriteXml
          // produce attribute-style rows for the transform.
          column.ColumnMapping = System.Data.MappingType.Attribute;

          // Define Element Type
          writer.WriteStartElement("s", "AttributeType", "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882");
          writer.WriteAttributeString("name", "", column.ToString());
          // Column numbers are 1-based, so the first column is written as "1".
          writer.WriteAttributeString("rs", "number", @"urn:schemas-microsoft-com:rowset", (pos + 1).ToString());
          writer.WriteAttributeString("rs", "nullable", @"urn:schemas-microsoft-com:rowset", column.AllowDBNull.ToString().ToLower());
          writer.WriteAttributeString("rs", "write", @"urn:schemas-microsoft-com:rowset", Boolean.TrueString);

          // Define data type of the element
          writer.WriteStartElement("s", "datatype", "uuid:BDC6E3F0-6DA3-11d1-A2A3-00AA00C14882");
          writer.WriteAttributeString("dt", "type", "uuid:C2F41010-65B3-11d1-A29F-00AA00C14882", GetDataType(column.DataType));

          int columnLength;
          // A MaxLength of -1, the DataColumn default, or 0 is treated as unset and replaced by
          // the per-type value. An unset int column gets 4, and an unset string column gets
          // int.MaxValue.
          if (column.MaxLength == 0 || column.MaxLength == -1)
            columnLength = GetMaxLength(column.DataType);
          else
            columnLength = column.MaxLength;
          writer.WriteAttributeString("dt", "maxLength", "uuid:C2F41010-65B3-11d1-A29F-00AA00C14882", columnLength.ToString());

          // Closes datatype and then AttributeType, in nesting order.
          writer.WriteEndElement();
          writer.WriteEndElement();
          writer.Flush();
        }
      }
      catch (Exception ex)
      {
        string msg = @"WriteSchema: Column " + pos + ", " + ex.Message;
        throw new ApplicationException(msg, ex);
      }
    }
  }

}
