/*
 * Tracks a detect, request and receive cycle with a timeout, starting in Idle because that is the
 * enum's zero value. ProcessEvent applies the first transition that matches the current state and
 * event, and ignores any event with no match. NeedToSendRequest reports whether a request is due.
 */
namespace PSVAgent4s.PjlLogs
{
    public class StateMachine
    {
        public enum SmStates
        {
            Idle = 0,
            Detected = 1,
            Requested = 2,
            TimedOut = 3
        }

        public SmStates state
        {
            get { return _s; }
        }

        SmStates _s;
        
        public enum SmEvents
        {
            Detect = 0,
            Request = 1,
            Receive = 2,
            Timer = 3
        }
        
        /// <summary>
        /// The checks run in order and each returns after one transition. For example, TimedOut
        /// plus Request goes to Idle rather than Requested, because only Detected plus Request
        /// leads to Requested; Requested plus Detect goes back to Detected.
        /// </summary>
        public void ProcessEvent(SmEvents e)
        {
            if (_s == SmStates.Idle || _s == SmStates.TimedOut)
            {
                if (e == SmEvents.Detect)
                {
                    _s = SmStates.Detected;
                    return;
                }
            }
            if (_s == SmStates.Idle || _s == SmStates.Requested)
            {
                if (e == SmEvents.Timer)
                {
                    _s = SmStates.TimedOut;
                    return;
                }
            }
            if (_s == SmStates.Detected && e == SmEvents.Request)
            {
                _s = SmStates.Requested;
                return;
            }
            if (_s == SmStates.Requested || _s == SmStates.TimedOut)
            {
                if (e == SmEvents.Receive)
                {
                    _s = SmStates.Idle;
                    return;
                }
            }
            if (_s == SmStates.TimedOut && e == SmEvents.Request)
            {
                _s = SmStates.Idle;
                return;
            }
            if (_s == SmStates.Requested && e == SmEvents.Detect)
            {
                _s = SmStates.Detected;
            }
        }

        public bool NeedToSendRequest()
        {
            // A request is due right after a detection, and again after a timeout.
            return (_s == SmStates.Detected || _s == SmStates.TimedOut);
        }
    }
}
