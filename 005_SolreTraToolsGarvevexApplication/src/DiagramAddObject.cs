namespace SolreTra.Tools.Garvevex.Applications.Controllers
{
    using SolreTra.Tools.Garvevex.Constants;
    using SolreTra.Tools.Useful.Extensions;
    using Enum = SolreTra.Tools.Garvevex.Objects.Enum;

    public partial class Diagram
    {
        /// <summary>
        /// Places an object of this diagram as a block: its identifier goes at the end of the block list and a
        /// position entry in the given folder at the same index of the parallel position list. With a swimlane,
        /// the new index joins that lane's members; a lane not yet listed is added. Block.Delete undoes this.
        /// </summary>
        internal Block AddObjectToDiagram(Object blockObject, FolderNameSet folder, Enum? swimlane = null)
        {
            var blocks = Object.Properties[AttributeSet.blockList].AsArray();
            blocks.Items.Add(blockObject.ObjectIdentifier);
            ushort index = (ushort)(blocks.Items.Count - 1);

            var positions = Object.Properties[AttributeSet.blockPositionList].AsListOf();
            positions.Items.Add();
            positions.Items[index].AsStruct().Items[ComplexAttributes.ActivitySequencer.BlockPositionList.Category]
                .AsUnsignedShort().Value = (ushort)folder;

            if (swimlane.HasValue)
            {
                var lanes = Object.Properties[AttributeSet.stateBlockList].AsListOf();
                int lane = lanes.Items.IndexOf(ph => ph.AsStruct().Items[ComplexAttributes.ActivitySequencer.StateBlockList.State].AsEnum().Value == swimlane.Value);
                if (lane < 0)
                {
                    lanes.Items.Add();
                    lane = lanes.Items.Count - 1;
                    lanes.Items[lane].AsStruct().Items[ComplexAttributes.ActivitySequencer.StateBlockList.State].AsEnum().Value = swimlane.Value;
                }
                lanes.Items[lane].AsStruct().Items[ComplexAttributes.ActivitySequencer.StateBlockList.Members].AsListOf().Items.Add(index);
            }

            return Block.GetBlockInstance(this, index);
        }
    }
}
