/*
 * Enumerations for navigation records: approaches, fixes, routes, waypoints, radio aids, markers
 * and airspace boundaries. Several of these types number the same kind of aid differently, so each
 * value must be read with its own type.
 */
namespace WelnoVex.Flightsim.Enumerations {
   public enum ApproachType {
      /// <summary>
      /// Codes start at 1, and 0 has no member.
      /// </summary>
      GPS = 1,
      VOR = 2,
      NDB = 3,
      ILS = 4,
      LOCALIZER = 5,
      SDF = 6,
      LDA = 7,
      VORDME = 8,
      NDBDME = 9,
      RNAV = 10,
      LOCALIZER_BACKCOURSE = 11,
   }

   public enum FixType {
      /// <summary>
      /// Codes 1 and 7 have no member. VOR is 2 here but 3 in WaypointType.
      /// </summary>
      VOR = 2,
      NDB = 3,
      TERMINAL_NDB = 4,
      WAYPOINT = 5,
      TERMINAL_WAYPOINT = 6,
      LOCALIZER = 8,
      RUNWAY = 9,
   }

   public enum TransitionType {
      FULL = 1,
      DME = 2,
   }

   public enum RouteType {
      NONE = 0,
      VICTOR = 1,
      JET = 2,
      BOTH = 3,
   }

   public enum RouteNextPrevType {
      /// <summary>
      /// VOR and NDB use the same codes as in FixType, and NAMED takes 5 as WAYPOINT does there.
      /// </summary>
      VOR = 2,
      NDB = 3,
      NAMED = 5,
   }

   public enum WaypointType {
      NAMED = 1,
      UNNAMED = 2,
      VOR = 3,
      NDB = 4,
      OFF_ROUTE = 5,
      IAF = 6,
      FAF = 7,
   }

   public enum VorType {
      UNKNOWN = 0,
      TERMINAL = 1,
      LOW = 2,
      HIGH = 3,
      ILS = 4,
      VOT = 5,
   }

   public enum NDBType {
      COMPASS_POINT = 0,
      MH = 1,
      H = 2,
      HH = 3,
   }

   public enum MarkerType {
      INNER = 0,
      MIDDLE = 1,
      OUTER = 2,
      BACKCOURSE = 3,
   }

   public enum BoundaryType {
      NONE = 0,
      CENTER = 1,
      CLASS_A = 2,
      CLASS_B = 3,
      CLASS_C = 4,
      CLASS_D = 5,
      CLASS_E = 6,
      CLASS_F = 7,
      CLASS_G = 8,
      TOWER = 9,
      CLEARANCE = 10,
      GROUND = 11,
      DEPARTURE = 12,
      APPROACH = 13,
      MOA = 14,
      RESTRICTED = 15,
      PROHIBITED = 16,
      WARNING = 17,
      ALERT = 18,
      DANGER = 19,
      NATIONAL_PARK = 20,
      MODEC = 21,
      RADAR = 22,
      TRAINING = 23,
   }

   public enum BoundaryAltitudeType {
      /// <summary>
      /// UNKNOWN is 0, the default value.
      /// </summary>
      UNKNOWN = 0,
      MEAN_SEA_LEVEL = 1,
      ABOVE_GROUND_LEVEL = 2,
      UNLIMITED = 3,
   }

   /// <summary>
   /// The code in the first byte of each boundary geometry element.
   /// </summary>
   public enum BoundaryLineType {
      /// <summary>
      /// The two arc directions are separate codes here, 4 and 5, while Rotation numbers its
      /// members 0 and 1.
      /// </summary>
      START = 1,
      LINE = 2,
      ORIGIN = 3,
      ARC_CLOCKWISE = 4,
      ARC_COUNTER_CLOCKWISE = 5,
      CIRCLE = 6,
   }

   public enum Rotation {
      CLOCKWISE,
      COUNTER_CLOCKWISE,
   }

   public enum GeopolType {
      COASTLINE,
      BOUNDARY,
   }
}
