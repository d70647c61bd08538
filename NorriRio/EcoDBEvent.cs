using System;

namespace NorriRio
{
    /// <summary>
    /// What the energy part of NorriRio asks the main window to do.
    /// </summary>
    public enum EcoDBEvent
    {
        /// <summary>Parts or U-values changed: show the project anew.</summary>
        DoRefreshEcoDB
    }

    public class EcoDBEventArgs : EventArgs
    {
        public EcoDBEventArgs(EcoDBEvent ecoEvent) { Event = ecoEvent; }

        public EcoDBEvent Event { get; private set; }
    }

    public delegate void EcoDBEventHandler(object sender, EcoDBEventArgs e);

    /// <summary>
    /// NorriRio's drawing primitives, as building parts map to them.
    /// </summary>
    public enum PrimitiveType
    {
        RECTANGULAR,
        ROUNDED_WINDOW,
        WALL,
        INT_WALL,
        ROOF,
        GROUND_FLOOR,
        CEILING,
        OTHER
    }
}
