/*
 * Drives the state machine engine with Door machines. One door is addressed by its Id, the other
 * by the name it is registered under. States are read only after StopStateMachineEngine returns.
 * The engine is then started again to send a further event to a machine that kept its state.
 */
using System;
using SolreTra.StateMachineEngine;
using Xunit;

namespace SolreTra.StateMachineEngine.Tests
{
    /// <summary>
    /// A door: Closed -open-> Open -close-> Closed -lock(key)-> Locked -unlock(key)-> Closed.
    /// A wrong key throws, which leaves the state as it was.
    /// </summary>
    public class Door : StateMachine
    {
        string state = "Closed";

        protected override void ProcessEvent(object anEvent, object args)
        {
            // The key joins the current state and the event. A pair with no case, such as
            // Locked/open, leaves the state unchanged.
            switch (state + "/" + anEvent)
            {
                case "Closed/open": state = "Open"; break;
                case "Open/close": state = "Closed"; break;
                case "Closed/lock": state = "Locked"; break;
                case "Locked/unlock":
                    // Throwing before the assignment keeps the door Locked.
                    if ((string)args != "key") throw new ArgumentException("wrong key");
                    state = "Closed";
                    break;
            }
        }

        public override object GetState() => state;
    }

    public class EngineTests
    {
        [Fact]
        public void EventsMoveAMachineThroughItsStatesInOrder()
        {
            var engine = Engine.Instance;
            engine.StartStateMachineEngine(null, 2);
            var door = new Door();
            var frontDoor = new Door();
            // frontDoor gets events only through this name, by the four-argument SendEvent.
            engine.RegisterWellKnownStateMachine(frontDoor, "FrontDoor");
            // The door goes Closed, Open, Closed, Locked; the last open finds no Locked/open case.
            foreach (var e in new[] { "open", "close", "lock", "open" })
            {
                engine.SendEvent(door.Id, e, null);
            }
            engine.SendEvent(door.Id, "unlock", "wrong");
            engine.SendEvent(null, "FrontDoor", "open", null);
            engine.StopStateMachineEngine();

            // "open" while Locked is ignored, and the wrong key is refused.
            Assert.Equal("Locked", door.GetState());
            Assert.Equal("Open", frontDoor.GetState());

            // The restarted engine reaches the same door, still Locked, and the right key closes
            // it.
            engine.StartStateMachineEngine(null, 1);
            engine.SendEvent(door.Id, "unlock", "key");
            engine.StopStateMachineEngine();
            Assert.Equal("Closed", door.GetState());
            door.Dispose();
            frontDoor.Dispose();
        }
    }
}
