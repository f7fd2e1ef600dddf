/*
 * Assigns explicit integer codes to runway parts, from offset thresholds to approach lights, with
 * separate members for the primary and secondary end.
 */
using System.Xml.Serialization;

namespace WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord {
   public enum RunwayElementID {

   /// <summary>
   /// Numbering starts at 5, so the default value 0 matches no named member.
   /// </summary>
   PrimaryOffsetThreshold = 5,
    SecondaryOffsetThreshold = 6,
    PrimaryBlastpad = 7,
    SecondaryBlastpad = 8,
    PrimaryOverrun = 9,
    SecondaryOverrun = 10,
    PrimaryVasiLeft = 11,
    PrimaryVasiRight = 12,
    SecondaryVasiLeft = 13,
    SecondaryVasiRight = 14,
    PrimaryApproachLights = 15,
    SecondaryApproachLights = 16,
    }
}
