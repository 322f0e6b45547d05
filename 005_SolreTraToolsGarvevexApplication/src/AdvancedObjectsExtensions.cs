/*
 * Extension methods that turn a generic Object into a richer view (diagram, block, port, hardware
 * point or extension attribute point) by walking its Parent chain and looking the result up in the
 * owning diagram. Every method except AsDiagram returns null when given a null object. Most also
 * return null when the expected parent or match is absent. AsPort instead throws for a context it
 * does not handle.
 */
using System;
using System.Linq;
using SolreTra.Tools.Garvevex.Objects;
using SolreTra.Tools.Useful.Exceptions;
using SolreTra.Tools.Useful.Extensions;


namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    public static class AdvancedObjectsExtensions
    {
        public static Diagram AsDiagram(this Object obj)
        {
            return Diagram.GetDiagramInstance(obj);
        }

        /// <summary>
        /// Climbing starts at the parent, so the object itself is never tested as a diagram. The
        /// loop stops at the first ancestor that yields a diagram, or when the parent chain runs
        /// out.
        /// </summary>
        public static Diagram GetContainingDiagram(this Object obj)
        {
            if (obj == null) return null;
            Object currObj = obj;
            Diagram diagram = null;
            while (currObj.IsNotNull() && diagram == null)
            {
                currObj = currObj.Parent;
                diagram = Diagram.GetDiagramInstance(currObj);
            }
            return diagram;
        }
        /// <summary>
        /// The block is looked up only in the diagram that is obj's direct parent, matched by obj's
        /// own identifier. A parent that is not a diagram gives null.
        /// </summary>
        public static Block AsBlock(this Object obj)
        {
            if (obj == null) return null;
            Diagram diagram = obj.Parent.AsDiagram();
            if (diagram == null) return null;
            return Block.GetBlockInstance(diagram, obj.ObjectIdentifier);
        }

        /// <summary>
        /// The context says where obj sits. With Block, obj is a port object under a block under
        /// the diagram, and the port whose object identifier equals obj's is returned. With
        /// Diagram, obj is the block itself, and the block's first port is returned, or null if it
        /// has none.
        /// </summary>
        public static Port AsPort(this Object obj, PortContext context)
        {
            if (obj == null) return null;
            Diagram diagram;
            BACoid? blockBacOId;
            Func<Port, bool> portLambda;
            switch (context)
            {
                case PortContext.Block:
                {
                    diagram = obj.Parent?.Parent?.AsDiagram();
                    blockBacOId = obj.Parent?.ObjectIdentifier;
                    portLambda = (p) => p.Object.ObjectIdentifier == obj.ObjectIdentifier;
                    break;
                }
                case PortContext.Diagram:
                {
                    diagram = obj.Parent?.AsDiagram();
                    blockBacOId = obj.ObjectIdentifier;
                    portLambda = (p) => true;
                    break;
                }
                default:
                {
                    throw new ArgumentValueException<PortContext>(nameof(context), context, $"Parameter {nameof(context)} is not a supported value of {nameof(PortContext)}: {context}.");
                }
            }
            if (diagram == null) return null;
            // blockBacOId was filled by the chosen case from either obj or its parent, and it is
            // compared with each block's object identifier.
            Block block = diagram.Blocks.FirstOrDefault((o) => o.Object.ObjectIdentifier == blockBacOId.Value);
            if (block == null) return null;

            return block.Ports.FirstOrDefault(portLambda);
        }

        /// <summary>
        /// A hardware point is produced only when obj's class has a BACnet class id listed in
        /// HardwarePoint.BacNetClasses and its parent's class counts as a device class. Any other
        /// combination gives null.
        /// </summary>
        public static HardwarePoint AsHardwarePoint(this Object obj)
        {
            if (obj == null) return null;
            if (obj.Class.BacNetClassId.HasValue)
            {
                if (HardwarePoint.BacNetClasses.Contains(obj.Class.BacNetClassId.Value))
                {
                    if (Helpers.IsDeviceClass(obj.Parent.Class))
                    {
                        return new HardwarePoint(obj);
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// The first class test is the same as in AsHardwarePoint. Here, though, the parent's class
        /// must also be listed in HardwarePoint.BacNetClasses instead of passing the device-class
        /// test.
        /// </summary>
        public static GenericInterfaces.ExtensionAttributePoint AsExtensionAttributePoint(this Object obj)
        {
            if (obj == null) return null;
            if (obj.Class.BacNetClassId.HasValue)
            {
                if (HardwarePoint.BacNetClasses.Contains(obj.Class.BacNetClassId.Value))
                {
                    // BacNetClassId.Value is read on the parent only after a HasValue check.
                    if (obj.Parent.Class.BacNetClassId.HasValue && HardwarePoint.BacNetClasses.Contains(obj.Parent.Class.BacNetClassId.Value))
                    {
                        return new GenericInterfaces.ExtensionAttributePoint(obj);
                    }
                }
            }

            return null;
        }
    }
}
