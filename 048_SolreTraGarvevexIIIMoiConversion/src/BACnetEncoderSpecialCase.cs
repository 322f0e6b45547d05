/*
 * Turns XML-described property values into BACnet constructed encodings for data types that need
 * hand-written layouts, writing straight into the caller's BACnetWriter. A public method that
 * completes normally frames its output in an opening and a closing of the caller's context tag, so
 * the writer's open/close pairs stay balanced, and between them writes each field with a context
 * or application tag. Field values are read through GetListElement, which hides how the XML wraps
 * them: listOf and array nodes index their children, list and struct nodes unwrap one level, and
 * scalar nodes return themselves. Several array-valued builders take useElementIndex to treat
 * dataNode as one element rather than a collection, and refuse element 0. Nested values are handed
 * to XmltoMoi.EncodeAttibuteData and XmltoMoi.ObjectIdfromXmlNode.
 */
namespace SolreTra.GarvevexIII.MoiConversions
{
  using SolreTra.Garvevex.BACnet;
  using System;
  using System.Linq;
  using System.Xml;

  /// <summary>
  /// Holds no state; every method writes only to the writer passed in. A false return can still
  /// leave tags already written, because several methods emit the outer tag before a choice or
  /// shape check fails.
  /// </summary>
  internal static class BACNetEncoderSpecialCase
  {
    /// <summary>
    /// Without useElementIndex each child of node is one recipient; with it, node itself is the
    /// single recipient, encoded once provided node has at least one child, and elementIndex is not
    /// read. The result is that of the last recipient encoded, or true when nothing was encoded.
    /// </summary>
    public static bool BACBuildRecipientList( BACnetWriter writer, XmlNode node, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      bool encodeResult = true;
      writer.WriteOpenCS( tag );
      // The Select puts node itself in place of each child when useElementIndex is set, so the
      // body sees the element directly; the break below stops after one pass.
      foreach (XmlNode onode in node.Cast<XmlNode>().Select( child => (useElementIndex ? node : child) ))
      {
        // Element 0 holds the recipient choice. Offset 3 maps the destination positions used by
        // BACRecipientListEncode onto this node: for choice 1 the network number comes from 5 − 3
        // = 2, the address from 3 and the port from 4. A false result from an earlier recipient is
        // overwritten by later ones.
        encodeResult = BACRecipientListEncode( writer, onode, Convert.ToUInt16( GetListElement( onode, 0 ).InnerText ), 3 );
        
        if (useElementIndex)
        {
          break;
        }
      }
      writer.WriteCloseCS( tag );
      return encodeResult;
    }

    /// <summary>
    /// Field positions are a fixed position minus indexOffset, so the same code serves a standalone
    /// recipient node (offset 3) and a full destination node (offset 0). Any choice other than 0, 1
    /// or 2 writes nothing and returns false. bacnetIpEncode starts true and is cleared by any
    /// address byte that is not 0xFF.
    /// </summary>
    static bool BACRecipientListEncode( BACnetWriter writer, XmlNode dataNode, Int32 choice, Int32 indexOffset )
    {
      bool bacnetIpEncode = true;
      XmlNode childNode;

      switch( (choice) )
      {
        case 0:
          // Choice 0: the text is an instance number, combined with object type 8 and written
          // under context tag 0.
          childNode = GetListElement( dataNode, 4 - indexOffset );
          ObjectIdentifier oid = new ObjectIdentifier( 8, Convert.ToUInt32( childNode.InnerText ) );
          writer.WriteObjectIdentifierCS( oid, 0 );

        break;
        case 1:
          // Choice 1 wraps an application-tagged network number and an address octet string in
          // context tag 1.
          writer.WriteOpenCS( (Byte)1 );
          childNode = GetListElement( dataNode, 5 - indexOffset );
          writer.WriteUnsignedAP( Convert.ToUInt32( childNode.InnerText ) );
          childNode = GetListElement( dataNode, 6 - indexOffset );

          // Six bytes: four address bytes from the address node's first four elements, then the
          // port, high byte first.
          Byte[] rawBytes = new Byte[6];

          for( Int32 i = 0; i < 4; i++ )
          {
            // Convert.ToByte throws on text outside 0 to 255.
            rawBytes[i] = Convert.ToByte( GetListElement( childNode, i ).InnerText );
            
            if( rawBytes[i] != 0xFF )
            {
              bacnetIpEncode = false;
            }
          }
          // When all four bytes are 0xFF the address is written as an empty octet string and the
          // port element is never read.
          if( bacnetIpEncode )
          {
            writer.WriteOctetStringAP( new OctetString(new Byte[0]) );
          }
          else
          {
            childNode = GetListElement( dataNode, 7 - indexOffset );
            // High byte by integer division: port 47808 gives 186 (0xBA); the cast on the next
            // line keeps the low 8 bits, 47808 − 186 × 256 = 192 (0xC0), so bytes 4 and 5 become
            // BA C0.
            rawBytes[4] = (Byte)(Convert.ToUInt16( childNode.InnerText ) / 256);
            rawBytes[5] = (Byte)Convert.ToUInt16( childNode.InnerText );
            writer.WriteOctetStringAP( new OctetString(rawBytes) );
          }
          writer.WriteCloseCS( (Byte)1 );

        break;
        case 2:
          writer.WriteOpenCS( (Byte)1 );
          childNode = GetListElement( dataNode, 5 - indexOffset );
          writer.WriteUnsignedAP( Convert.ToUInt32( childNode.InnerText ) );
          // Choice 2 uses a one-byte address from the first child of the address node; 0xFF is
          // written as an empty octet string, any other value as that single byte.
          Byte[] dataLink = new Byte[1];
          childNode = GetListElement( dataNode, 6 - indexOffset );
          dataLink[0] = Convert.ToByte( childNode.FirstChild.InnerText );
          if( dataLink[0] != 0xFF )
          {
            bacnetIpEncode = false;
          }
          writer.WriteOctetStringAP( bacnetIpEncode ? new OctetString(new Byte[0]) : new OctetString(dataLink) );
          writer.WriteCloseCS( (Byte)1 );

        break;
        default:
          return false;
      }

      return true;
    }

    /// <summary>
    /// The node name picks the form: "float" becomes a real under context tag 0, "short" or "long"
    /// a signed integer under context tag 1. Any other name leaves the tag pair empty and still
    /// returns true.
    /// </summary>
    public static bool BACBuildScale( BACnetWriter writer, XmlNode dataNode, Byte tag )
    {
      writer.WriteOpenCS( tag );
      switch( dataNode.Name.ToLower() )
      {
        case "float":
          // float.Parse uses the current culture, so the decimal separator expected in the text
          // follows the machine's settings.
          writer.WriteRealCS( float.Parse( dataNode.InnerText ), (Byte)0 );
        break;
        case "short":
        case "long":
          writer.WriteSignedCS( Convert.ToInt32( dataNode.InnerText ), (Byte)1 );
        break;
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Elements 0 and 1 go out as unsigned values under context tags 0 and 1. A scalar dataNode
    /// yields the same text for both, since GetListElement returns the node itself.
    /// </summary>
    public static bool BACBuildPreScale( BACnetWriter writer, XmlNode dataNode, Byte tag )
    {
      writer.WriteOpenCS( tag );

      writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( dataNode, 0 ).InnerText ), 0 );
      writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( dataNode, 1 ).InnerText ), 1 );

      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Element 0 is a two-element timestamp, date then time, wrapped in context tag 0; elements 1
    /// to 3 follow under context tags 1 to 3.
    /// </summary>
    public static bool BACBuildAccumulatorRecord( BACnetWriter writer, XmlNode dataNode, Byte tag )
    {
      writer.WriteOpenCS( tag );
      XmlNode timestamp = GetListElement( dataNode, 0 );          // timestamp
      writer.WriteOpenCS( 0 );
      writer.WriteDateAP( BACnetDate.Parse( GetListElement( timestamp, 0 ).InnerText, "yyyy" ) );
      writer.WriteTimeAP( BACnetTime.Parse( GetListElement( timestamp, 1 ).InnerText ) );
      writer.WriteCloseCS( 0 );

      writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( dataNode, 1 ).InnerText ), 1 );  // present-value
      writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( dataNode, 2 ).InnerText ), 2 );  // accumulated-value
      writer.WriteEnumCS( Convert.ToUInt16( GetListElement( dataNode, 3 ).InnerText ), 3 );         // accumulator-status

      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Without useElementIndex each element of dataNode is one action list; with it, dataNode is
    /// that single list, and elementIndex only matters for the check against 0. Each action list is
    /// wrapped in context tag 0 and holds commands of exactly 13 elements. Returns false without
    /// writing when element 0 is requested or the node is named "enum".
    /// </summary>
    public static bool BACBuildAction( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      if( dataNode.Name.ToLower() == "enum" )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      int arrayLength = dataNode.ChildNodes.Count;
      XmlNode actionArray;
      // arrayLength counts dataNode's children even in single-element mode; the break at the end
      // limits that mode to one pass, and a dataNode with no children writes just the outer tags.
      for( Int32 i = 0; i < arrayLength; i++ )
      {
        actionArray = dataNode;
        if( !useElementIndex )
        {
          actionArray = GetListElement( dataNode, i );
        }
        writer.WriteOpenCS( 0x00 );
        int commandLength = actionArray.ChildNodes.Count;
        for( Int32 j = 0; j < commandLength; j++ )
        {
          XmlNode command = GetListElement( actionArray, j );
          // A command of any other size raises BACnetException, leaving the tags already opened
          // unclosed in the writer.
          if( command.ChildNodes.Count != 13 )
          {
            throw new BACnetException( "fix" );
          }
          XmlNode child = GetListElement( command, 0 );
          // Elements 0, 4, 7 and 9 are presence flags, each gating the optional field after it
          // (context tags 0, 3, 5 and 6). Elements 2, 3 and 6 are always written under tags 1, 2
          // and 4, and elements 11 and 12 as booleans under tags 7 and 8. Flags accept
          // "true"/"false" or integers through GetBoolean.
          if( GetBoolean( child.InnerText.ToLower() ) )
          {
            child = GetListElement( command, 1 );
            writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( child ), 0 );
          }
          child = GetListElement( command, 2 );
          writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( child ), 1 );
          child = GetListElement( command, 3 );
          writer.WriteEnumCS( Convert.ToUInt16( child.InnerText ), 2 );
          child = GetListElement( command, 4 );
          if( GetBoolean( child.InnerText.ToLower() ) )
          {
            child = GetListElement( command, 5 );
            writer.WriteUnsignedCS( Convert.ToUInt32( child.InnerText ), 3 );
          }
          // Element 6 is passed whole to EncodeAttibuteData with tag 4, so its type is decided
          // there rather than here.
          XmltoMoi.EncodeAttibuteData( GetListElement( command, 6 ), writer, 4, true );
          child = GetListElement( command, 7 );
          if( GetBoolean( child.InnerText.ToLower() ) )
          {
            child = GetListElement( command, 8 );
            // Convert.ToByte limits this field to 0 to 255 before it is written as unsigned.
            writer.WriteUnsignedCS( Convert.ToByte( child.InnerText ), 5 );
          }
          child = GetListElement( command, 9 );
          if( GetBoolean( child.InnerText.ToLower() ) )
          {
            child = GetListElement( command, 10 );
            writer.WriteUnsignedCS( Convert.ToUInt32( child.InnerText ), 6 );
          }
          child = GetListElement( command, 11 );
          writer.WriteBooleanCS( GetBoolean( child.InnerText.ToLower() ), 7 );
          child = GetListElement( command, 12 );
          writer.WriteBooleanCS( GetBoolean( child.InnerText.ToLower() ), 8 );
        }
        writer.WriteCloseCS( 0x00 );
        if( useElementIndex )
        {
          break;
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Text that does not parse as a boolean is read as an integer, with nonzero meaning true.
    /// This lets "1" and "0" be used as well as "true" and "false".
    /// </summary>
    static bool GetBoolean( string text )
    {
      Boolean b;
      // Text that is neither a boolean nor an integer, such as "yes", makes Convert.ToInt32 throw.
      if( !Boolean.TryParse( text, out b ) )
      {
        return Convert.ToBoolean( Convert.ToInt32( text ) );
      }
      return b;
    }

    /// <summary>
    /// Returns element index of parent. listOf and array nodes hold values as direct children; list
    /// and struct nodes hold one wrapper per element, so the wrapper's first child is returned.
    /// Names are compared lowercased. Every reader in this class goes through here, so a change to
    /// the mapping changes all of them.
    /// </summary>
    static XmlNode GetListElement( XmlNode parent, Int32 index )
    {
      XmlNode child;
      switch( parent.Name.ToLower() )
      {
        case "listof":
        case "array":
          child = parent.ChildNodes[index];
        break;
        case "list":
        case "struct":
          child = parent.ChildNodes[index].FirstChild;
        break;
        // Scalar nodes ignore index: asking for element 5 of a plain value node returns that node,
        // which lets callers read a single value with the same call.
        default:
          child = parent;
        break;
      }
      return child;
    }

    /// <summary>
    /// Element 0 chooses the form and doubles as the context tag: 0 and 1 write element 1 as
    /// unsigned, limited to 0 to 65535 by Convert.ToUInt16; 2 writes it as a real. Any other choice
    /// leaves the tag pair empty and returns false.
    /// </summary>
    public static bool BACBuildShedLevel( BACnetWriter writer, XmlNode dataNode, Byte tag )
    {
      bool operationPerformed = true;
      writer.WriteOpenCS( tag );
      Byte choice = Convert.ToByte( GetListElement( dataNode, 0 ).InnerText );
      switch( choice )
      {
        case 0:
        case 1:
          writer.WriteUnsignedCS( Convert.ToUInt16( GetListElement( dataNode, 1 ).InnerText ), choice );
        break;
        case 2:
          writer.WriteRealCS( float.Parse( GetListElement( dataNode, 1 ).InnerText ), choice );
        break;
        default:
          operationPerformed = false;
        break;
      }
      writer.WriteCloseCS( tag );
      return operationPerformed;
    }

    /// <summary>
    /// Each reference's element 0 is an optional object identifier under context tag 0, written
    /// only when the node carries an "id" attribute whose value is not 1023; element 1 is always
    /// written under context tag 1. useElementIndex treats dataNode as the single reference and
    /// refuses element 0.
    /// </summary>
    public static bool BACBuildMemberList( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      for( Int32 i = 0; i < dataNode.ChildNodes.Count; i++ )
      {
        XmlNode referenceNode = dataNode;
        if( !useElementIndex )
        {
          referenceNode = GetListElement( dataNode, i );
        }
        XmlNode child = GetListElement( referenceNode, 0 );
        if( (child.Attributes != null) && (child.Attributes["id"] != null) )
        {
          if( Convert.ToUInt16( child.Attributes["id"].Value ) != 1023 )
          {
            writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( child ), 0 );
          }
        }
        child = GetListElement( referenceNode, 1 );
        writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( child ), 1 );
        if( useElementIndex )
        {
          break;
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Each element of dataNode is one day's list, wrapped in context tag 0. An entry is written as
    /// its two values through EncodeAttibuteData with tag 0, and entries without exactly two
    /// elements are skipped, so a day with no usable entries still gives an empty context 0 pair.
    /// </summary>
    public static bool BACBuildWeeklySchedule( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      for( Int32 i = 0; i < dataNode.ChildNodes.Count; i++ )
      {
        XmlNode array = dataNode;
        if( !useElementIndex )
        {
          array = GetListElement( dataNode, i );
        }
        writer.WriteOpenCS( 0x00 );
        for( Int32 j = 0; j < array.ChildNodes.Count; j++ )
        {
          XmlNode listOf = GetListElement( array, j );
          if( listOf.ChildNodes.Count == 2 )
          {
            XmltoMoi.EncodeAttibuteData( GetListElement( listOf, 0 ), writer, 0, false );
            XmltoMoi.EncodeAttibuteData( GetListElement( listOf, 1 ), writer, 0, false );
          }
        }
        writer.WriteCloseCS( 0x00 );
        if( useElementIndex )
        {
          break;
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// An entry must have exactly 7 elements: 0 picks the period form, 1 to 4 hold the candidate
    /// periods of which only the chosen one is read, 5 the time-value list and 6 the unsigned
    /// written under context tag 3. Entries of any other size are skipped with nothing written.
    /// </summary>
    public static bool BACBuildExceptionSchedule( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      XmlNode child;
      for( Int32 i = 0; i < dataNode.ChildNodes.Count; i++ )
      {
        XmlNode referenceNode = dataNode;
        if( !useElementIndex )
        {
          referenceNode = GetListElement( dataNode, i );
        }
        // In single-element mode the break is only reached inside this check, so a dataNode of the
        // wrong size is skipped on every pass.
        if( referenceNode.ChildNodes.Count == 0x07 )
        {
          Byte exceptionDate = Convert.ToByte( GetListElement( referenceNode, 0 ).InnerText );
          // Forms 0 and 8 write no period, and unlisted values also fall through silently; the
          // time-value list and the tag 3 field are written either way.
          switch( exceptionDate )
          {
            case 0x00:
            case 0x08:
            break;
            case 1:
              child = GetListElement( referenceNode, 1 );
              writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( child ), 1 );
            break;
            case 2:
              child = GetListElement( referenceNode, 2 );
              writer.WriteOpenCS( (Byte)0 );
              writer.WriteDateCS( BACnetDate.Parse( child.InnerText, "yyyy" ), (Byte)0 );
              writer.WriteCloseCS( (Byte)0 );
            break;
            // Form 3 reads both children of element 3 through their first child, so each must be a
            // wrapper node; without exactly two children only an empty context 0 pair is written.
            case 3:
              child = GetListElement( referenceNode, 3 );
              writer.WriteOpenCS( (Byte)0 );
              if( child.ChildNodes.Count == 2 )
              {
                writer.WriteOpenCS( (Byte)1 );
                XmltoMoi.EncodeAttibuteData( child.ChildNodes[0].FirstChild, writer, 0, false );
                XmltoMoi.EncodeAttibuteData( child.ChildNodes[1].FirstChild, writer, 0, false );
                writer.WriteCloseCS( (Byte)1 );
              }
              writer.WriteCloseCS( (Byte)0 );
            break;
            case 4:
              child = GetListElement( referenceNode, 4 );
              writer.WriteOpenCS( (Byte)0 );
              writer.WriteOctetStringCS( OctetString.Parse( child.InnerText ), (Byte)2 );
              writer.WriteCloseCS( (Byte)0 );
            break;
          }
          // The time-value pairs go inside context tag 2 with the same two-element rule as the
          // weekly schedule.
          writer.WriteOpenCS( (Byte)2 );
          child = GetListElement( referenceNode, 5 );
          for( Int32 j = 0; j < child.ChildNodes.Count; j++ )
          {
            XmlNode listOf = GetListElement( child, j );
            if( listOf.ChildNodes.Count == 2 )
            {
              XmltoMoi.EncodeAttibuteData( GetListElement( listOf, 0 ), writer, 0, false );
              XmltoMoi.EncodeAttibuteData( GetListElement( listOf, 1 ), writer, 0, false );
            }
          }
          writer.WriteCloseCS( (Byte)2 );
          child = GetListElement( referenceNode, 6 );
          writer.WriteUnsignedCS( Convert.ToUInt32( child.InnerText ), (Byte)3 );
          
          if( useElementIndex )
          {
            break;
          }
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// References have two to four elements: object identifier (tag 0) and property enum (tag 1)
    /// always; array index (tag 2) only when present and not 0xFFFF; a further object identifier
    /// (tag 3) only when present with an "id" attribute other than 1023.
    /// </summary>
    public static bool BACBuildListOfPropRefs( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      for( Int32 i = 0; i < dataNode.ChildNodes.Count; i++ )
      {
        XmlNode referenceNode = dataNode;
        if( !useElementIndex )
        {
          referenceNode = GetListElement( dataNode, i );
        }
        // A reference with fewer than two elements ends the whole list here, so later references
        // are dropped, though the closing tag is still written.
        if( referenceNode.ChildNodes.Count < 2 )
        {
          break;
        }
        writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( GetListElement( referenceNode, 0 ) ), 0 );
        writer.WriteEnumCS( Convert.ToUInt16( GetListElement( referenceNode, 1 ).InnerText ), 1 );
        if( referenceNode.ChildNodes.Count > 2 )
        {
          if( Convert.ToUInt32( GetListElement( referenceNode, 2 ).InnerText ) != 0xFFFF )
          {   
            writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( referenceNode, 2 ).InnerText ), 2 );
          }
        }
        if( referenceNode.ChildNodes.Count > 3 )
        {
          XmlNode child = GetListElement( referenceNode, 3 );
          if( (child.Attributes != null) && (child.Attributes["id"] != null) )
          {
            if( Convert.ToUInt16( child.Attributes["id"].Value ) != 1023 )
            {
              writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( child ), 3 );
            }
          }
        }
        if( useElementIndex )
        {
          break;
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// A four-element node is a choice: element 0 selects 1 for a date from element 1 (tag 0), 2
    /// for a two-element range from element 2 via EncodeAttibuteData with tag 1, or 3 for an octet
    /// string from element 3 (tag 2). Other nodes are dispatched by their exact, case-sensitive
    /// name. Unmatched choices or names write nothing.
    /// </summary>
    public static bool BACBuildDateList( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      for( Int32 i = 0; i < dataNode.ChildNodes.Count; i++ )
      {
        XmlNode referenceNode = dataNode;
        if( !useElementIndex )
        {
          referenceNode = GetListElement( dataNode, i );
        }
        if( referenceNode.ChildNodes.Count == 0x04 )
        {
          XmlNode child = GetListElement( referenceNode, 0 );
          switch( Convert.ToByte( child.InnerText ) )
          {
            case 1:
              child = GetListElement( referenceNode, 1 );
              writer.WriteDateCS( BACnetDate.Parse( child.InnerText, "yyyy" ), (Byte)0 );
            break;
            case 2:
              child = GetListElement( referenceNode, 2 );
              if( child.ChildNodes.Count == 2 )
              {
                XmltoMoi.EncodeAttibuteData( child, writer, 1, true );
              }
            break;
            case 3:
              child = GetListElement( referenceNode, 3 );
              writer.WriteOctetStringCS( OctetString.Parse( child.InnerText ), (Byte)2 );
            break;
          }
        }
        else
        {
          switch( referenceNode.Name )
          {
            case "date":
              writer.WriteDateCS( BACnetDate.Parse( referenceNode.InnerText, "yyyy" ), (Byte)0 );
            break;
            case "struct":
            case "list":
              if( referenceNode.ChildNodes.Count == 2 )
              {
                XmltoMoi.EncodeAttibuteData( referenceNode, writer, 1, true );
              }
            break;
            case "hexBinary":
              writer.WriteOctetStringCS( OctetString.Parse( referenceNode.InnerText ), (Byte)2 );
            break;
          }
        }
        if( useElementIndex )
        {
          break;
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Element 0 is the event type, which also becomes the context tag around its parameters, held
    /// in element 1. Types outside 0 to 5 write only the outer tag pair and still return true.
    /// useElementIndex and elementIndex are not read.
    /// </summary>
    public static bool BACBuildEventParameters( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      writer.WriteOpenCS( tag );
      UInt32 eventType = Convert.ToUInt32( GetListElement( dataNode, 0 ).InnerText );
      XmlNode parameter = GetListElement( dataNode, 1 );
      switch( eventType )
      {
        case 0:   //ChangeOfBitStringParameter
          // Type 0: element 0 as unsigned (tag 0), element 1 as a bit string (tag 1), then every
          // child of element 2 as an application-tagged bit string inside context tag 2.
          writer.WriteOpenCS( (Byte)0 );
          writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( parameter, 0 ).InnerText ), (Byte)0 );
          writer.WriteBitStringCS( BitString.Parse( GetListElement( parameter, 1 ).InnerText ), 1 );
          writer.WriteOpenCS( (Byte)2 );
          {
            XmlNode bitMask = GetListElement( parameter, 2 );
            for( Int32 k = 0; k < bitMask.ChildNodes.Count; k++ )
            {
              writer.WriteBitStringAP( BitString.Parse( GetListElement( bitMask, k ).InnerText ) );
            }
          }
          writer.WriteCloseCS( (Byte)0x02 );
          writer.WriteCloseCS( (Byte)0 );
        break;
        case 1: //ChangeOfStateParameter
          writer.WriteOpenCS( (Byte)1 );
          writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( parameter, 0 ).InnerText), (Byte)0 );
          writer.WriteOpenCS( (Byte)1 );
          UInt32 valid_unsignedTagNumber;
          XmlNode cosValueList;
          // The value tag can be given explicitly: when element 1 is an unsignedShort or
          // unsignedLong node, its value is the tag number and the values sit in element 2.
          // Otherwise the values are in element 1 and the tag starts at 0x0A, switching to 0 for
          // booleans or 0x0B for unsigned values, judged from the first value's name only.
          if( (GetListElement( parameter, 1 ).Name.ToLower() == "unsignedshort") 
           || (GetListElement( parameter, 1 ).Name.ToLower() == "unsignedlong") )
          {
            cosValueList = GetListElement( parameter, 1 );
            valid_unsignedTagNumber = Convert.ToUInt32( cosValueList.InnerText );
            cosValueList = GetListElement( parameter, 2 );
          }
          else
          {
            valid_unsignedTagNumber = 0x0A;
            cosValueList = GetListElement( parameter, 1 );
            if( cosValueList.ChildNodes.Count > 0 )
            {
              switch( GetListElement( cosValueList, 0 ).Name.ToLower() )
              {
                case "boolean":
                  valid_unsignedTagNumber = 0x00;
                break;
                case "unsignedshort":
                case "unsignedlong":
                  valid_unsignedTagNumber = 0x0B;
                break;
              }
            }
          }
          // Tag 0 writes booleans, 0x0B unsigned values, any other tag enumerations; an explicit
          // tag of 2 writes every value as an enum under context tag 2. Convert.ToByte throws when
          // an explicit tag exceeds 255.
          for( Int32 j = 0; j < cosValueList.ChildNodes.Count; j++ )
          {
            switch( valid_unsignedTagNumber )
            {
              case 0x00:
                writer.WriteBooleanCS( GetBoolean( GetListElement( cosValueList, j ).InnerText ), Convert.ToByte( valid_unsignedTagNumber ) );
              break;
              case 0x0B:
                writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( cosValueList, j ).InnerText ), Convert.ToByte( valid_unsignedTagNumber ) );
              break;
              default:
                writer.WriteEnumCS( Convert.ToUInt16( GetListElement( cosValueList, j ).InnerText ), Convert.ToByte( valid_unsignedTagNumber ) );
              break;
            }
          }
          // The first close ends the value list, the second the type 1 wrapper; both use tag 1.
          writer.WriteCloseCS( 0x01 );
          writer.WriteCloseCS( 0x01 );
        break;
        case 2: //CommandFailureParameter
          writer.WriteOpenCS( (Byte)2 );
          writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( parameter, 0 ).InnerText ), (Byte)0 );
          writer.WriteOpenCS( (Byte)1 );
          // The kind comes from the first child of element 1's wrapper, so element 1 must be
          // wrapped: a "bits" node becomes a bit string under tag 0, anything else a real under
          // tag 1, both inside context tag 1.
          if( parameter.ChildNodes[1].FirstChild.Name.ToLower() == "bits" )
          {
            writer.WriteBitStringCS( BitString.Parse( GetListElement( parameter, 1 ).InnerText ), (Byte)0 );
          }
          else
          {
            writer.WriteRealCS( float.Parse( GetListElement( parameter, 1 ).InnerText ), (Byte)1 );
          }
          writer.WriteCloseCS( (Byte)1 );
          writer.WriteCloseCS( (Byte)2 );
        break;
        case 3: //FloatingLimitParameter
          writer.WriteOpenCS( (Byte)3 );
          writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( parameter, 0 ).InnerText ), (Byte)0 );
          // The reference goes through BACBuildInputReference with tag 1; its result is ignored,
          // so a reference of the wrong shape just leaves no tag 1 field.
          BACBuildInputReference( writer, GetListElement( parameter, 1 ), (Byte)1, false, 0xFFFF );
          writer.WriteCloseCS( (Byte)3 );
        break;
        case 4: //OutOfRangeParameter
          writer.WriteOpenCS( (Byte)4 );
          writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( parameter, 0 ).InnerText ), (Byte)0 );
          BACBuildInputReference( writer, GetListElement( parameter, 1 ), (Byte)1, false, 0xFFFF );
          writer.WriteRealCS( float.Parse( GetListElement( parameter, 2 ).InnerText ), (Byte)2 );
          writer.WriteRealCS( float.Parse( GetListElement( parameter, 3 ).InnerText ), (Byte)3 );
          writer.WriteRealCS( float.Parse( GetListElement( parameter, 4 ).InnerText ), (Byte)4 );
          writer.WriteCloseCS( (Byte)4 );
        break;
        case 5: //ChangeOfReliability
          writer.WriteOpenCS( (Byte)5 );
          writer.WriteUnsignedCS( Convert.ToUInt32( GetListElement( parameter, 0 ).InnerText ), (Byte)0 );
          writer.WriteRealCS( float.Parse( GetListElement( parameter, 1 ).InnerText ), (Byte)1 );
          writer.WriteRealCS( float.Parse( GetListElement( parameter, 2 ).InnerText ), (Byte)2 );
          writer.WriteRealCS( float.Parse( GetListElement( parameter, 3 ).InnerText ), (Byte)3 );
          writer.WriteCloseCS( (Byte)5 );
        break;
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// For each member, element 0 is a container whose own element 0 is the object identifier (tag
    /// 0). Element 1 is the property list inside tag 1, each entry written as an enum (tag 0) plus
    /// an unsigned (tag 1) that is left out when it equals 0xFFFF.
    /// </summary>
    public static bool BACBuildListOfGroupMembrs( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      for( Int32 i = 0; i < dataNode.ChildNodes.Count; i++ )
      {
        XmlNode referenceNode = dataNode;
        if( !useElementIndex )
        {
          referenceNode = GetListElement( dataNode, i );
        }
        XmlNode child = GetListElement( referenceNode, 0 ); //Object_Identifier
        writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( GetListElement( child, 0 ) ), 0x00 );
        child = GetListElement( referenceNode, 1 ); //List of property values
        writer.WriteOpenCS( (Byte)1 );
        for( Int32 j = 0; j < child.ChildNodes.Count; j++ )
        {
          XmlNode referenceNodeChild = GetListElement( child, j );
          XmlNode propertyValue = GetListElement( referenceNodeChild, 0 ); //Property_Identifier - ENUMERATED
          writer.WriteEnumCS( Convert.ToUInt16( propertyValue.InnerText ), 0 );
          propertyValue = GetListElement( referenceNodeChild, 1 ); //Unsigned32 - optional
          if( Convert.ToUInt32( propertyValue.InnerText ) != 0xFFFF )
          {
            writer.WriteUnsignedCS( Convert.ToUInt32( propertyValue.InnerText ), 1 );
          }
        }
        writer.WriteCloseCS( (Byte)1 );
        if( useElementIndex )
        {
          break;
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Element 0 gives the form and element 1 a number. Form 0 writes only the time of day taken
    /// from XmltoMoi.Timestamp2Datetime, with hundredths 0; form 1 writes the number unchanged as
    /// unsigned under tag 1; form 2 writes application-tagged date and time inside tag 2. Other
    /// forms are skipped.
    /// </summary>
    public static bool BACBuildEventTimeStamps( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      for( Int32 i = 0; i < dataNode.ChildNodes.Count; i++ )
      {
        XmlNode referenceNode = dataNode;
        if( !useElementIndex )
        {
          referenceNode = GetListElement( dataNode, i );
        }
        Byte choice = Convert.ToByte( GetListElement( referenceNode, 0 ).InnerText );
        switch( choice )
        {
          case 0:
            {
              XmlNode timestampChild = GetListElement( referenceNode, 1 );
              DateTime timestamp = XmltoMoi.Timestamp2Datetime( Convert.ToUInt32( timestampChild.InnerText ) );
              writer.WriteTimeCS( new BACnetTime( Convert.ToByte( timestamp.Hour ), Convert.ToByte( timestamp.Minute ),
                                  Convert.ToByte( timestamp.Second ), 0 ), (Byte)0 );
            }
          break;
          case 1:
            {
              XmlNode timestampChild = GetListElement( referenceNode, 1 );
              writer.WriteUnsignedCS( Convert.ToUInt32( timestampChild.InnerText ), (Byte)1 );
            }
          break;
          case 2:
            {
              XmlNode timestampChild = GetListElement( referenceNode, 1 );
              DateTime dt = XmltoMoi.Timestamp2Datetime( Convert.ToUInt32( timestampChild.InnerText ) );
              writer.WriteOpenCS( (Byte)2 );
                // The year is written since 1900 and the weekday as Monday 1 to Sunday 7.
                writer.WriteDateAP( new BACnetDate( dt ) );
                writer.WriteTimeAP( new BACnetTime( Convert.ToByte( dt.Hour ), Convert.ToByte( dt.Minute ), Convert.ToByte( dt.Second ), 0 ) );
              writer.WriteCloseCS( (Byte)2 );
            }
          break;
        }
        if( useElementIndex )
        {
          break;
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Each destination must have exactly 11 elements or a BACnetException is thrown. Elements 0 to
    /// 2 and 8 to 10 go to EncodeAttibuteData with tag 0; element 3 is the recipient choice, and
    /// offset 0 lets BACRecipientListEncode read the recipient fields straight from elements 4 to
    /// 7.
    /// </summary>
    public static bool BACBuildDestinationList( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      for( Int32 i = 0; i < dataNode.ChildNodes.Count; i++ )
      {
        XmlNode referenceNode = dataNode;
        if( !useElementIndex )
        {
          referenceNode = GetListElement( dataNode, i );
        }
        if( referenceNode.ChildNodes.Count != 11 )
        {
          throw new BACnetException( "Incorrect number of elements in BACnetDestination" );
        }
        XmlNode dataChild;
        Int32 j;
        for( j = 0; j <= 2; j++ ) //valid days, start/end time
        {
          dataChild = GetListElement( referenceNode, j );
          XmltoMoi.EncodeAttibuteData( dataChild, writer, 0, false );
        }
        dataChild = GetListElement( referenceNode, 3 ); //recipient
        // The recipient result is ignored, so an unknown choice just leaves the recipient out.
        BACRecipientListEncode( writer, referenceNode, Convert.ToUInt16( dataChild.InnerText ), 0 );
        for( j = 8; j <= 10; j++ ) //proc-id, conf-notif-lvl, transitions
        {
          dataChild = GetListElement( referenceNode, j );
          XmltoMoi.EncodeAttibuteData( dataChild, writer, 0, false );
        }
        if( useElementIndex )
        {
          break;
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// The whole node is passed to EncodeAttibuteData with tag 2 inside the caller's tag; the index
    /// arguments are not read.
    /// </summary>
    public static bool BACBuildTimeOfLastRestart( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      writer.WriteOpenCS( tag );
      XmltoMoi.EncodeAttibuteData( dataNode, writer, 2, true );
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// A two-element node goes through EncodeAttibuteData with tag 2. Otherwise element 0 decides:
    /// a node named "time" becomes a time under tag 0, any other node an unsigned under tag 1, and
    /// a null element an unsigned 0 under tag 1.
    /// </summary>
    public static bool BACBuildLastRestoreTime( BACnetWriter writer, XmlNode dataNode, Byte tag )
    {
      writer.WriteOpenCS( tag );
      if( dataNode.ChildNodes.Count == 2 ) //UTC timestamp present
      {
        XmltoMoi.EncodeAttibuteData( dataNode, writer, 2, true ); //UTC DT
      }
      else //either unspecified or a Time value
      {
        // A "time" node with only a text child has a count of 1, and GetListElement returns the
        // node itself, so it reaches the time branch.
        XmlNode timeChild = GetListElement( dataNode, 0 );
        // Null comes back when the lookup runs past the end, e.g. an empty listOf or array node,
        // because the XmlNodeList indexer returns null there.
        if( timeChild != null )
        {
          if( timeChild.Name.ToLower() == "time" )
          {
            writer.WriteTimeCS( BACnetTime.Parse( timeChild.InnerText ), (Byte)0 );
          }
          else
          {
            writer.WriteUnsignedCS( Convert.ToUInt32( timeChild.InnerText ), 1 );
          }
        }
        else
        {
          writer.WriteUnsignedCS( 0, 1 );
        }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Per subscription: tag 0 holds the recipient, then tag 1 holds object identifier and property
    /// enum from element 1, then element 2 as boolean (tag 2), element 3 as unsigned (tag 3) and
    /// element 4 as real (tag 4). Element 0 is refused in single-element mode.
    /// </summary>
    public static bool BACBuildActiveCOVSubscriptionList( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( (useElementIndex) && (elementIndex == 0) )
      {
        return false;
      }
      writer.WriteOpenCS( tag );
      XmlNode child;
      for( Int32 i = 0; i < dataNode.ChildNodes.Count; i++ )
      {
        XmlNode referenceNode = dataNode;
        if( !useElementIndex )
        {
          referenceNode = GetListElement( dataNode, i );
        }
        // Nesting here is tag 0 (recipient), tag 0, tag 1 (network number and address,
        // application-tagged); the first two closes unwind the inner pair, and the third, after
        // the tag 1 unsigned from element 2, ends the outer tag 0.
        writer.WriteOpenCS( 0x00 );
        XmlNode cosSubListNode = GetListElement( referenceNode, 0 );
        writer.WriteOpenCS( (Byte)0 );
        writer.WriteOpenCS( (Byte)1 );
        XmlNode cosPropListChild = GetListElement( cosSubListNode, 0 );
        writer.WriteUnsignedAP( Convert.ToUInt32( cosPropListChild.InnerText ) );
        cosPropListChild = GetListElement( cosSubListNode, 1 );
        writer.WriteOctetStringAP( OctetString.Parse( cosPropListChild.InnerText ) );
        writer.WriteCloseCS( (Byte)1 );
        writer.WriteCloseCS( (Byte)0 );
        cosPropListChild = GetListElement( cosSubListNode, 2 );
        writer.WriteUnsignedCS( Convert.ToUInt32( cosPropListChild.InnerText ), (Byte)1 );
        writer.WriteCloseCS( (Byte)0 );
        writer.WriteOpenCS( (Byte)1 );
        cosSubListNode = GetListElement( referenceNode, 1 );
        cosPropListChild = GetListElement( cosSubListNode, 0 );
        writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( cosPropListChild ), (Byte)0 );
        cosPropListChild = GetListElement( cosSubListNode, 1 );
        writer.WriteEnumCS( Convert.ToUInt16( cosPropListChild.InnerText ), (Byte)1 );
        writer.WriteCloseCS( (Byte)1 );
        cosSubListNode = GetListElement( referenceNode, 2 );
        writer.WriteBooleanCS( GetBoolean( cosSubListNode.InnerText ), (Byte)2 );
        cosSubListNode = GetListElement( referenceNode, 3 );
        writer.WriteUnsignedCS( Convert.ToUInt32( cosSubListNode.InnerText ), (Byte)3 );
        cosSubListNode = GetListElement( referenceNode, 4 );
        writer.WriteRealCS( float.Parse( cosSubListNode.InnerText ), (Byte)4 );

      if( useElementIndex )
      {
        break;
      }
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Writes one reference only when dataNode has three elements, or four with element 3 named
    /// bacoid, and elements 0 and 1 are named bacoid and enum (case-insensitive). Anything else,
    /// including useElementIndex set, writes nothing and returns false. Element 2 is left out when
    /// 0xFFFF, element 3 when its "id" attribute is 1023.
    /// </summary>
    public static bool BACBuildInputReference( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      Int32 refCount = dataNode.ChildNodes.Count;
      bool encodeResult = false;
      if( ((refCount == 4) && (GetListElement( dataNode, 3 ).Name.ToLower() == "bacoid")) || 
          (refCount == 0x03) )    //nulls are encoded with the three fields
      {
        if( !useElementIndex )
        {
          if( (GetListElement( dataNode, 0 ).Name.ToLower() == "bacoid") && 
              (GetListElement( dataNode, 1 ).Name.ToLower() == "enum") )
          {
            writer.WriteOpenCS( tag );
            writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( GetListElement( dataNode, 0 ) ), (Byte)0 );
            writer.WriteEnumCS( Convert.ToUInt16( GetListElement( dataNode, 1 ).InnerText ), (Byte)1 );
            UInt32 propArrayIndex_unsigned32 = Convert.ToUInt32( GetListElement( dataNode, 2 ).InnerText );
            if( propArrayIndex_unsigned32 != 0xFFFF )
            {
              writer.WriteUnsignedCS( propArrayIndex_unsigned32, (Byte)2 );
            }
            if( (refCount == 4) && (Convert.ToUInt16( GetListElement( dataNode, 3 ).Attributes["id"].Value ) != 1023) )
            {
              writer.WriteObjectIdentifierCS( XmltoMoi.ObjectIdfromXmlNode( GetListElement( dataNode, 3 ) ), (Byte)3 );
            }
            writer.WriteCloseCS( tag );
            encodeResult = true;
          }
        }
      }
      return encodeResult;
    }

    /// <summary>
    /// Element 0 named "string" returns false at once; for a scalar dataNode this tests dataNode's
    /// own name. A non-list node writes nothing and returns false. An empty list gives true; a list
    /// of lists writes each reference with its position as context tag, stopping at the first
    /// failure; a flat list is written as one reference under tag 0 only when element 2 is a "none"
    /// node holding 0xFFFF. The outer tags are written even when the result is false.
    /// </summary>
    public static bool BACBuildListOfInputReference( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      bool encodeResult = false;
      XmlNode child = GetListElement( dataNode, 0 );
      if( child.Name.ToLower() == "string" )
      {
        return false;
      }
      if( IsList( dataNode ) )
      {
        Int32 listLenght = dataNode.ChildNodes.Count;
        writer.WriteOpenCS( tag );
        if( listLenght == 0 )
        {
          encodeResult = true;
        }
        else if( IsList( GetListElement( dataNode, 0 ) ) )
        {
          for( Int32 i = 0; i < listLenght; i++ )
          {
            child = GetListElement( dataNode, i );
            // Position i becomes the context tag, so the first reference gets tag 0 and the second
            // tag 1; the Byte cast wraps past 255.
            encodeResult = BACBuildInputReference( writer, child, (Byte)i, useElementIndex, elementIndex );
            if( !encodeResult )
            {
              break;
            }
          }
        }
        else
        {
          if( (GetListElement( dataNode, 2 ).Name.ToLower() == "none") && (Convert.ToUInt32( GetListElement( dataNode, 2 ).InnerText ) == 0xFFFF))
          {
            //this contained a null
            encodeResult = BACBuildInputReference( writer, dataNode, (Byte)0, useElementIndex, elementIndex );
          }
        }
        writer.WriteCloseCS( tag );
      }
      return encodeResult;
    }

    /// <summary>
    /// Needs a list node with at least 30 elements; exactly the first 30 are written, each as a
    /// real (tag 0) followed by an unsigned limited to 0 to 255 by Convert.ToByte (tag 1). A node
    /// that is not a list returns false without writing.
    /// </summary>
    public static bool BACBuildIEIEJConsumedWH( BACnetWriter writer, XmlNode dataNode, Byte tag, bool useElementIndex, UInt16 elementIndex )
    {
      if( !IsList( dataNode ) )
      {
        return false;
      }

      writer.WriteOpenCS( tag );
      for( Int32 i = 0; i < 30; i++ )
      {
        XmlNode child = GetListElement( dataNode, i );
        writer.WriteRealCS( float.Parse( GetListElement( child, 0 ).InnerText ), (Byte)0 );
        writer.WriteUnsignedCS( Convert.ToByte( GetListElement( child, 1 ).InnerText ), (Byte)1 );
      }
      writer.WriteCloseCS( tag );
      return true;
    }

    /// <summary>
    /// Compares the node name exactly and case-sensitively against the four container names.
    /// </summary>
    static bool IsList( XmlNode node )
    {
      bool isList = false;
      string text = node.Name;
      if( ((text == "struct") || (text == "listof")) || ((text == "array") || (text == "list")) )
      {
        isList = true;
      }
      return isList;
    }
  }
}
