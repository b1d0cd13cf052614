/*
 * Holds a TimelineEventRenderer and an ITimelineEvent. Both are set once by the constructor
 * without null checks and are exposed through read-only properties.
 */
using ixdeMex.Framework.Core.Timeline;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TimelineEventHitTestResult
    {
        private TimelineEventRenderer _Renderer;
        private ITimelineEvent _TimelineEvent;

        public TimelineEventHitTestResult(TimelineEventRenderer renderer, ITimelineEvent timelineEvent)
        {
            this._Renderer = renderer;
            this._TimelineEvent = timelineEvent;
        }

        public TimelineEventRenderer Renderer { get { return _Renderer; } }
        public ITimelineEvent TimelineEvent { get { return _TimelineEvent; } }
    }
}
