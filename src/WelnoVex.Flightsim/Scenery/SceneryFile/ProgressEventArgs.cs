/*
 * Event-argument classes for progress, object-change, log and error notifications. Each is a set
 * of plain get/set properties with no checks.
 */
using System;
using WelnoVex.Flightsim.Enumerations;

namespace WelnoVex.Flightsim.Scenery.SceneryFile
{
    /// <summary>
    /// Nothing ties Value to the Minimum..Maximum range, so readers should not assume it lies
    /// between them.
    /// </summary>
    public class ProgressEventArgs : EventArgs
    {
        private int minimum;
        public int Minimum
        {
            get { return minimum; }
            set { minimum = value; }
        }

        private int maximum;
        public int Maximum
        {
            get { return maximum; }
            set { maximum = value; }
        }

        private int currentValue;
        public int Value
        {
            get { return currentValue; }
            set { currentValue = value; }
        }

        private string status;
        public string Status
        {
            get { return status; }
            set { status= value; }
        }

        private string title;
        public string Title
        {
            get { return title; }
            set { title = value; }
        }

    }

    /// <summary>
    /// Carries only the kind of change, not the object that changed.
    /// </summary>
    public class SceneryObjectChangedEventArgs : EventArgs
    {
        private ObjectChangedType changeType;
        public ObjectChangedType ChangeType
        {
            get { return changeType; }
            set { changeType = value; }
        }
    }



    public class LogEventArgs : EventArgs
    {
        /// <summary>
        /// Level is an unrestricted int, and no range is enforced here.
        /// </summary>
        private int level;
        public int Level
        {
            get { return level; }
            set { level = value; }
        }

        private string message;
        public string Message
        {
            get { return message; }
            set { message = value; }
        }
    }

    public class SceneryObjectErrorArgs : EventArgs
    {
        private string message;
        public string Message
        {
            get { return message; }
            set { message = value; }
        }

        /// <summary>
        /// Starts as an empty Exception, so Ex is non-null until a caller assigns null.
        /// </summary>
        private Exception ex = new Exception();
        public Exception Ex
        {
            get { return ex; }
            set { ex = value; }
        }

    }
}
