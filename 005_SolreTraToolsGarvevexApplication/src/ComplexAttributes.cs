/*
 * Defines named integer slot numbers for the parts of composite attribute values, nested first by
 * object kind and then by attribute, so code can write ExceptionSchedule.Date rather than a bare
 * 2. Within each group the numbers start at 0 and rise by one. All fields are static readonly
 * rather than const, so they are read at run time and cannot be used as case labels or attribute
 * arguments.
 */
using System;

namespace SolreTra.Tools.Garvevex.Applications.Controllers {
    internal static class ComplexAttributes {
        public static class JalberioSchedule {
            /// <summary>
            /// Seven slots, 0 to 6. The DateRange and TimeValues slots are themselves composite,
            /// and their parts are numbered in the nested Members classes below.
            /// </summary>
            public static class ExceptionSchedule {
                public static readonly Int32 Type = 0;
                public static readonly Int32 CalendarReference = 1;
                public static readonly Int32 Date = 2;
                public static readonly Int32 DateRange = 3;
                public static readonly Int32 WeekAndDate = 4;
                public static readonly Int32 TimeValues = 5;
                public static readonly Int32 Priority = 6;

                /// <summary>
                /// Parts of the value held in the DateRange slot (3): StartDate is its part 0 and
                /// EndDate its part 1.
                /// </summary>
                public static class DateRangeMembers {
                    public static readonly Int32 StartDate = 0;
                    public static readonly Int32 EndDate = 1;
                }

                public static class TimeValuesMembers {
                    public static readonly Int32 Time = 0;
                    public static readonly Int32 Value = 1;
                }
            }

            /// <summary>
            /// Uses the same two-slot layout, Time 0 and Value 1, as
            /// ExceptionSchedule.TimeValuesMembers, but it is declared separately, so changing one
            /// leaves the other as it is.
            /// </summary>
            public static class WeeklySchedule {
                public static readonly Int32 Time = 0;
                public static readonly Int32 Value = 1;
            }
        }

        public static class ActivitySequencer {
            /// <summary>
            /// Four slots describing a link: the source block and attribute at 0 and 1, and the
            /// destination block and attribute at 2 and 3.
            /// </summary>
            public static class ConnectionList {
                public static readonly Int32 SourceBlock = 0;
                public static readonly Int32 SourceAttribute = 1;
                public static readonly Int32 DestinationBlock = 2;
                public static readonly Int32 DestinationAttribute = 3;
            }

            public static class StateBlockList {
                public static readonly Int32 State = 0;
                public static readonly Int32 Members = 1;
            }

            /// <summary>
            /// Shares the State 0 and Members 1 layout with StateBlockList. Connection numbers the
            /// two parts of an entry, Index 0 and Type 1.
            /// </summary>
            public static class StateConnectionList {
                public static readonly Int32 State = 0;
                public static readonly Int32 Members = 1;

                public static class Connection {
                    public static readonly Int32 Index = 0;
                    public static readonly Int32 Type = 1;

                    /// <summary>
                    /// Unlike the Int32 slot numbers around it, these fields are UInt16 values (0,
                    /// 1 and 2), so code comparing against them works in UInt16 or a widened type.
                    /// </summary>
                    public static class Types {
                        public static readonly UInt16 Normal = 0;
                        public static readonly UInt16 Feedback = 1;
                        public static readonly UInt16 Passthrough = 2;
                    }
                }
            }

            public static class ContinuationList {
                public static readonly Int32 Hidden = 0;
                public static readonly Int32 Text = 1;
            }

            public static class BlockPositionList {
                public static readonly Int32 X = 0;
                public static readonly Int32 Y = 1;
                public static readonly Int32 Category = 2;
            }
        }

        public static class FiniteStateMachine {
            public static class SimpleStateArray {
                public static readonly Int32 StateName = 0;
                public static readonly Int32 StateEnum = 1;
                public static readonly Int32 StateValue = 2;
            }

            public static class TransitionExpressionArray {
                public static readonly Int32 OperatorA = 0;
                public static readonly Int32 Operand = 1;
                public static readonly Int32 OperatorBType = 2;
                public static readonly Int32 OperatorBValue = 3;
            }

            public static class InputInformationArray {
                public static readonly Int32 InputLabel = 0;
                public static readonly Int32 InputType = 1;
                public static readonly Int32 TransitionMapping = 2;
            }
        }

        public static class ControlSequence {
            /// <summary>
            /// Six slots: the comparison fields ObjectId, Attribute, Relation and Value come first,
            /// followed by the Active and Enabled flags at 4 and 5.
            /// </summary>
            public static class BreakConditions {
                public static readonly Int32 ObjectId = 0;
                public static readonly Int32 Attribute = 1;
                public static readonly Int32 Relation = 2;
                public static readonly Int32 Value = 3;
                public static readonly Int32 Active = 4;
                public static readonly Int32 Enabled = 5;
            }
        }

        public static class SimpleInterlock {
            /// <summary>
            /// Seven slots, 0 to 6, for one interlock source entry.
            /// </summary>
            public static class Source {
                public static readonly Int32 ReferenceName = 0;
                public static readonly Int32 Relation = 1;
                public static readonly Int32 Value = 2;
                public static readonly Int32 Differential = 3;
                public static readonly Int32 Difference = 4;
                public static readonly Int32 Result = 5;
                public static readonly Int32 Reliable = 6;
            }
        }

        public static class RemoteDisplayDevice {
            public static class InputList {
                /// <summary>
                /// Page has three slots. Its PointList slot (2) holds entries that use the two-slot
                /// Point layout.
                /// </summary>
                public static class Page {
                    public static readonly Int32 PageIdentifier = 0;
                    public static readonly Int32 Name = 1;
                    public static readonly Int32 PointList = 2;

                    public static class Point {
                        public static readonly Int32 PointIdentifier = 0;
                        public static readonly Int32 ReadOnly = 1;
                    }
                }
            }
        }
    }
}
