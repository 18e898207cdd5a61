using System;
using System.Diagnostics;

namespace Fish
{
    /// <summary>
    /// A simple timer class used for debugging. Tracks a single individual timer that can be printed to the {debug} console.
    /// Timers that are started must be stopped. Use a generic timer class provided by a debugging library or IDE if
    /// the use of multiple timers is preferred.
    /// </summary>
    public class DebugTimer
    {

        /// <summary> Name of the timer. </summary>
        readonly string name;

        public string Name
        {
            get { return name; }
        }

        // Whether the timer has been started or not.
        // Timers can only be started while they are not already started.
        bool started;

        public bool Started
        {
            get { return started; }
        }

        public bool doPrint;

        /// <summary>
        /// The stopwatch class that we're actually using for the timer.
        /// Using this class allows us to have an extremely precise timer.
        /// </summary>
        readonly Stopwatch 
            stopwatch;

        public double TotalTime
        {
            get { return stopwatch.Elapsed.TotalSeconds; }
        }

        double frameStartTime;

        public double FrameTime
        {
            get { return stopwatch.Elapsed.TotalSeconds - frameStartTime; }
        }

        public string message;

        DebugTimer()
        {

        }

        public DebugTimer(string key)
        {
            name = key;
            message = "";

            stopwatch = new Stopwatch();
        }

        public DebugTimer(string key, string _message)
        {
            name = key;
            message = _message;

            stopwatch = new Stopwatch();
        }

        /// <summary>
        /// Begins wich the start of the given timer.
        /// </summary>
        public void Start()
        {
            started = true;

            stopwatch.Start();
        }

        /// <summary>
        /// Stops the given timer. You must call this function!
        /// </summary>
        public void Stop()
        {
            if (!started) return;
            
            stopwatch.Stop();

            started = false;
        }

        public void ResetTimeThisFrame()
        {
            frameStartTime = stopwatch.Elapsed.TotalSeconds;
        }

        public void Reset()
        {
            stopwatch.Reset();
            started = false;
            frameStartTime = 0;
        }

        public override string ToString()
        {
            if (!message.Equals(""))
                return $"{name}: {message} - Total Time: {TotalTime} - Frame Time: {FrameTime}";
            else
                return $"{name} - Total Time: {TotalTime} - Frame Time: {FrameTime}";
        }
    }
}
