using System;
using System.Text.RegularExpressions;

namespace SolreTra.Garvevex.DataAccess.DataSourceAddressResolution
{
   /// <summary>
   /// Defines a reference to a FacilitySmartNAE.
   /// </summary>
   public class MstpReference : DataReference
   {
      public const int WildcardInstanceId = 0x3fffff; // 4194303 or 22 bits
      public const uint DefaultObjectInstance = WildcardInstanceId;

      /// <summary>
      /// Initializes a new instance of the <see cref="MstpReference" /> class.
      /// </summary>
      /// <param name="reference">The reference.</param>
      public MstpReference(string reference)
      {
         // The string is parsed by the Reference setter. A string that does not match leaves every
         // field at its default, so Reference then reads "/$MSTP:0:0:0:0", since a null Nae
         // formats as empty.
         this.Reference = reference;
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="MstpReference" /> class.
      /// </summary>
      /// <param name="MacAddress">A device mac address.</param>
      /// <param name="ClassId">A class id.</param>
      /// <param name="Instance">An attribute instance.</param>
      public MstpReference(ushort MacAddress, ushort ClassId, uint Instance)
      {
         // A null Nae formats as an empty string, so Reference starts with "/$MSTP:". This form
         // always uses trunk 1 and no router.
         Nae = null;
         trunk = 1;
         macAddress = MacAddress;
         classId = ClassId;
         instance = Instance;
         this.routingMacAddress = 0;
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="MstpReference" /> class.
      /// </summary>
      /// <param name="trunk">The trunk.</param>
      /// <param name="macAddress">A device mac address.</param>
      /// <param name="routerMacAddress">A mac address of a device the requests must be routed through.</param>
      /// <param name="classId">A class id.</param>
      /// <param name="instance">An attribute instance.</param>
      public MstpReference(ushort trunk, ushort macAddress, ushort routerMacAddress, ushort classId, uint instance)
      {
         Nae = null;
         this.trunk = trunk;
         this.macAddress = macAddress;
         this.classId = classId;
         this.instance = instance;
         this.routingMacAddress = routerMacAddress;
      }

      /// <summary>
      /// Initializes a new instance of the <see cref="MstpReference" /> class.
      /// </summary>
      /// <param name="DeviceInstance">A device instance.</param>
      /// <param name="ClassId">A class id.</param>
      /// <param name="Instance">An attribute instance.</param>
      public MstpReference(uint? DeviceInstance, ushort ClassId, uint Instance)
      {
         // A null DeviceInstance makes Reference fall back to the MAC form with MAC 0 and trunk 0.
         Nae = null;
         trunk = 0;
         macAddress = 0;
         deviceInstance = DeviceInstance;
         classId = ClassId;
         instance = Instance;
         this.routingMacAddress = 0;
      }

      /// <summary>
      /// Gets or sets the reference.
      /// </summary>
      /// <value>
      /// The reference.
      /// </value>
      public string Reference
      {
         get
         {
            // A device instance takes precedence over the MAC address. For example, Nae
            // "OD1/0/0/0", trunk 1, device 0, class 1, instance 1585 gives
            // "OD1/0/0/0/$MSTP:1:i.0:1:1585".
            if (deviceInstance != null)
            {
               return string.Format("{0}/$MSTP:{1}:i.{2}:{3}:{4}", Nae, trunk, deviceInstance, classId, instance);
            }
            else
            {
               // A router MAC of 0 means no routing, so the ".router" part is left out. For
               // example, MAC 5 through router 7 gives "...:1:5.7:2:3".
               if (routingMacAddress != 0)
               {
                  return string.Format("{0}/$MSTP:{1}:{2}.{3}:{4}:{5}", Nae, trunk, macAddress, routingMacAddress, classId, instance);
               }
               else
               {
                  return string.Format("{0}/$MSTP:{1}:{2}:{3}:{4}", Nae, trunk, macAddress, classId, instance);
               }
            }
         }
         set
         {
            // Parse failures are swallowed. An example is a number above 65535 in a ushort group,
            // which raises OverflowException. Fields assigned before the failing group keep their
            // new values.
            try
            {
               // Regular expression to validate reference based on String.Format above.
               // The only real change is to group the matches to be copied over to our members.
               Match parseValue = ReferenceRegex.Match(value);
               // When the regex does not match, no field is changed.
               if (parseValue.Success)
               {
                  GroupCollection groups = parseValue.Groups;

                  // Group 1 is greedy and the pattern is unanchored. The last "/$MSTP:" that lets
                  // the rest match splits the NAE from the address, and any text after the object
                  // instance is ignored.
                  Nae = groups[ReferenceGroupNae].Value;
                  trunk = ushort.Parse(groups[ReferenceGroupTrunk].Value);

                  // If it's missing the MAC, it has the device instance.
                  if (parseValue.Groups[ReferenceGroupAddressMac].Success)
                  {
                     // Group 5 succeeds only in the plain MAC form; group 4 succeeds only in the
                     // "i." form.
                     macAddress = ushort.Parse(groups[ReferenceGroupAddressMac].Value);

                     // The router group is optional: "5.7" yields MAC 5 and router 7, while "5"
                     // leaves the router untouched.
                     if (parseValue.Groups[ReferenceGroupAddressRouter].Success)
                     {
                        routingMacAddress = ushort.Parse(groups[ReferenceGroupAddressRouter].Value);
                     }
                  }
                  else
                  {
                     deviceInstance = uint.Parse(groups[ReferenceGroupAddressInstance].Value);
                  }

                  classId = ushort.Parse(groups[ReferenceGroupObjectClass].Value);
                  instance = uint.Parse(groups[ReferenceGroupObjectInstance].Value);
               }
            }
            catch { }
         }
      }

      /// <summary>
      /// Gets or sets the trunk.
      /// </summary>
      /// <value>
      /// The trunk.
      /// </value>
      public ushort Trunk
      {
         get { return trunk; }
         set { trunk = value; }
      }

      /// <summary>
      /// Gets or sets the Mac Address of the device the request must be routed through.
      /// </summary>
      /// <value>
      /// The routing mac address.
      /// </value>
      public ushort RoutingMacAddress
      {
         get { return routingMacAddress; }
         set { routingMacAddress = value; }
      }

      /// <summary>
      /// Returns a <see cref="System.String" /> that represents this instance.
      /// </summary>
      /// <returns>
      /// A <see cref="System.String" /> that represents this instance.
      /// </returns>
      public override string ToString()
      {
         return this.Reference;
      }

      /// <summary>
      /// Indicates whether the current object is equal to another object of the same type.
      /// </summary>
      /// <param name="obj">An object to compare with this object.</param>
      /// <returns>
      /// true if the current object is equal to the <paramref name="obj" /> parameter; otherwise, false.
      /// </returns>
      public override bool Equals(object obj)
      {
         if (obj == null)
         {
            return false;
         }
         if (GetType() != obj.GetType())
         {
            return false;
         }
         // The cast cannot fail because the exact runtime types matched above.
         MstpReference compareTo = (MstpReference)obj;

         // Equality is an ordinal, case-sensitive comparison of the formatted strings. A parsed
         // reference and a constructed one with the same fields are therefore equal.
         return Reference.Equals(compareTo.Reference);
      }

      /// <summary>
      /// Returns a hash code for this instance.
      /// </summary>
      /// <returns>
      /// A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.
      /// </returns>
      public override int GetHashCode()
      {
         // The hash uses the same string as Equals, so equal references hash alike.
         return this.Reference.GetHashCode();
      }

      /// <summary>
      /// Gets or sets the NAE name.
      /// </summary>
      /// <value>
      /// The NAE name.
      /// </value>
      public string NaeName { get { return Nae; } set { Nae = value; } }

      /// <summary>
      /// Describes the portion of the reference string.
      ///   OD1/0/0/0/$MSTP:1:i.0:1:1585
      /// </summary>
      private readonly static Regex ReferenceRegex = new Regex(@"(.*)/\$MSTP:(\d+):(i\.(\d+)|(\d+)\.?(\d+)?):(\d+):(\d+)");

      /// <summary>
      /// Group numbers count the opening parentheses in ReferenceRegex. Group 3 is only the
      /// alternation wrapper. Any change to the pattern requires renumbering these.
      /// </summary>
      private const int ReferenceGroupNae = 1;
      private const int ReferenceGroupTrunk = 2;
      private const int ReferenceGroupAddressInstance = 4;
      private const int ReferenceGroupAddressMac = 5;
      private const int ReferenceGroupAddressRouter = 6;
      private const int ReferenceGroupObjectClass = 7;
      private const int ReferenceGroupObjectInstance = 8;

      #region  Private Variables
      private string Nae;
      private ushort trunk;
      private ushort macAddress;
      private uint? deviceInstance;
      private ushort routingMacAddress;
      private ushort classId;
      private uint instance;

      #endregion
   }
}
