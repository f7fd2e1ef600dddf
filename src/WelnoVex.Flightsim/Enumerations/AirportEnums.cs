/*
 * Enumerations for airport records and their fields. A member without an explicit value is one
 * more than the member before it, or 0 when it comes first. So no member holds a value that falls
 * in a gap between the explicit numbers.
 */
namespace WelnoVex.Flightsim.Enumerations {
   /// <summary>
   /// The id at the start of each airport sub-record.
   /// </summary>
   public enum AirportElementID {
      /// <summary>
      /// Sub-record ids are not contiguous, so an id such as 0x05 still casts to AirportElementID
      /// but matches no named member.
      /// </summary>
      Runway = 0x04,
      Start = 0x11,
      Com = 0x12,
      Name = 0x19,
      Taxipoint = 0x1A,
      Parking = 0x1B,
      Taxipath = 0x1C,
      Taxiname = 0x1D,
      Approach = 0x24,
      Helipad = 0x26,
      Apron2 = 0x30,
      ApronLights = 0x31,
      AirportDelete = 0x33,
      Apron = 0x37,
      BlastFence = 0x38,
      BoundaryFence = 0x39,
      Jetway = 0x3A,
      Background = 0x3B,
      ParkingX = 0x3D,
      TowerObject = 0x66,
   }

   /// <summary>
   /// Numbers below 37 are written without the first character of their name, so each of those
   /// names is one character followed by two digits.
   /// </summary>
   public enum RunwayNumber {
      /// <summary>
      /// _00 takes 0 and each following name counts up by one, so every number from _00 to _36
      /// equals its runway number and NORTH continues at 37.
      /// </summary>
      _00, _01, _02, _03, _04, _05, _06, _07, _08, _09,
      _10, _11, _12, _13, _14, _15, _16, _17, _18, _19,
      _20, _21, _22, _23, _24, _25, _26, _27, _28, _29,
      _30, _31, _32, _33, _34, _35, _36,
      NORTH = 37,
      NORTHEAST = 38,
      EAST = 39,
      SOUTHEAST = 40,
      SOUTH = 41,
      SOUTHWEST = 42,
      WEST = 43,
      NORTHWEST = 44,
   }

   public enum RunwayDesignator {
      NONE = 0,
      LEFT = 1,
      RIGHT = 2,
      CENTER = 3,
      WATER = 4,
      A = 5,
      B = 6,
   }

   /// <summary>
   /// UNKNOWN1 and UNKNOWN2 stand for the unset byte (0xFF) and word (0xFFFF, read as -1).
   /// </summary>
   public enum RunwaySurface {
      /// <summary>
      /// Codes 5, 6, 10 and 11 have no member.
      /// </summary>
      CONCRETE = 0,
      GRASS = 1,
      WATER = 2,
      CEMENT = 3,
      ASPHALT = 4,
      CLAY = 7,
      SNOW = 8,
      ICE = 9,
      DIRT = 12,
      CORAL = 13,
      GRAVEL = 14,
      OIL_TREATED = 15,
      STEEL_MATS = 16,
      BITUMINOUS = 17,
      BRICK = 18,
      MACADAM = 19,
      PLANKS = 20,
      SAND = 21,
      SHALE = 22,
      TARMAC = 23,
      UNKNOWN = 254,
      UNKNOWN1 = 255,
      UNKNOWN2 = -1,
   }

   public enum RunwayEnd {
      /// <summary>
      /// NOT_SET is 0, the default value of a RunwayEnd field.
      /// </summary>
      NOT_SET,
      PRIMARY,
      SECONDARY,
   }

   public enum RunwayLightType {
      NONE = 0,
      LOW = 1,
      MEDIUM = 2,
      HIGH = 3,
   }

   public enum RunwayExtensionType {
      OFFSET_THRESHOLD,
      BLASTPAD,
      OVERRUN,
   }

   public enum YesNo {
      /// <summary>
      /// NO is 0 and YES is 1, so a 0 or 1 flag casts straight to this type.
      /// </summary>
      NO,
      YES,
   }

   public enum LeftRight {
      /// <summary>
      /// LEFT is 0 here but 1 in RunwayDesignator and TaxiSignJustification, so values must not be
      /// cast from one of these types to another.
      /// </summary>
      LEFT,
      RIGHT,
   }

   public enum StartType {
      /// <summary>
      /// No member is 0, so the default StartType value has no name; the same holds for
      /// TaxiSignSize, TaxiSignJustification and TaxiwayPointType.
      /// </summary>
      RUNWAY = 1,
      WATER = 2,
      HELIPAD = 3,
   }

   public enum HelipadType {
      NONE = 0,
      H = 1,
      SQUARE = 2,
      CIRCLE = 3,
      MEDICAL = 4,
   }

   public enum VasiType {
      NONE = 0,
      VASI21 = 1,
      VASI31 = 2,
      VASI22 = 3,
      VASI32 = 4,
      VASI23 = 5,
      VASI33 = 6,
      PAPI2 = 7,
      PAPI4 = 8,
      TRICOLOR = 9,
      PVASI = 10,
      TVASI = 11,
      BALL = 12,
      APAP = 13,
   }

   /// <summary>
   /// The values are the runway sub-record ids of the four VASI elements (see RunwayElementID).
   /// </summary>
   public enum VasiLocation {
      PRIMARY_LEFT = 11,
      PRIMARY_RIGHT = 12,
      SECONDARY_LEFT = 13,
      SECONDARY_RIGHT = 14,
   }

   public enum ApproachLightType {
      NONE = 0,
      ODALS = 1,
      MALSF = 2,
      MALSR = 3,
      SSALF = 4,
      SSALR = 5,
      ALSF1 = 6,
      ALSF2 = 7,
      RAIL = 8,
      CALVERT = 9,
      CALVERT2 = 10,
      MALS = 11,
      SALS = 12,
      SALSF = 13,
      SSALS = 14,
   }

   public enum ComType {
      /// <summary>
      /// Members run without gaps from 0 to 15.
      /// </summary>
      NONE = 0,
      ATIS = 1,
      MULTICOM = 2,
      UNICOM = 3,
      CTAF = 4,
      GROUND = 5,
      TOWER = 6,
      CLEARANCE = 7,
      APPROACH = 8,
      DEPARTURE = 9,
      CENTER = 10,
      FSS = 11,
      AWOS = 12,
      ASOS = 13,
      CLEARANCE_PRE_TAXI = 14,
      REMOTE_CLEARANCE_DELIVERY = 15,
   }

   public enum ParkingName {
      NONE = 0,
      PARKING = 1,
      N_PARKING = 2,
      NE_PARKING = 3,
      E_PARKING = 4,
      SE_PARKING = 5,
      S_PARKING = 6,
      SW_PARKING = 7,
      W_PARKING = 8,
      NW_PARKING = 9,
      GATE = 10,
      DOCK = 11,
      GATE_A = 12,
      /// <summary>
      /// GATE_B onward count up from GATE_A = 12, so GATE_B is 13 and GATE_Z is 37.
      /// </summary>
      GATE_B, GATE_C, GATE_D, GATE_E, GATE_F, GATE_G, GATE_H, GATE_I, GATE_J, GATE_K, GATE_L,
      GATE_M, GATE_N, GATE_O, GATE_P, GATE_Q, GATE_R, GATE_S, GATE_T, GATE_U, GATE_V, GATE_W,
      GATE_X, GATE_Y, GATE_Z,
   }

   public enum ParkingPushback {
      NONE = 0,
      LEFT = 1,
      RIGHT = 2,
      BOTH = 3,
   }

   public enum ParkingType {
      NONE = 0,
      RAMP_GA = 1,
      RAMP_GA_SMALL = 2,
      RAMP_GA_MEDIUM = 3,
      RAMP_GA_LARGE = 4,
      RAMP_CARGO = 5,
      RAMP_MIL_CARGO = 6,
      RAMP_MIL_COMBAT = 7,
      GATE_SMALL = 8,
      GATE_MEDIUM = 9,
      GATE_HEAVY = 10,
      DOCK_GA = 11,
      FUEL = 12,
      VEHICLE = 13,
   }

   public enum TaxiwayPointType {
      /// <summary>
      /// Code 3 has no member.
      /// </summary>
      NORMAL = 1,
      HOLD_SHORT = 2,
      ILS_HOLD_SHORT = 4,
      HOLD_SHORT_NO_DRAW = 5,
      ILS_HOLD_SHORT_NO_DRAW = 6,
   }

   public enum ForwardReverse {
      FORWARD = 0,
      REVERSE = 1,
   }

   public enum TaxiSignSize {
      SIZE1 = 1,
      SIZE2 = 2,
      SIZE3 = 3,
      SIZE4 = 4,
      SIZE5 = 5,
   }

   public enum TaxiSignJustification {
      LEFT = 1,
      RIGHT = 2,
   }

   /// <summary>
   /// 2-bit codes of the services and fuel trigger fields; slots left at 0 are not written.
   /// </summary>
   public enum FuelAvailability {
      /// <summary>
      /// The four values 0 to 3 fill a 2-bit field, so every 2-bit code has a name.
      /// </summary>
      NoFuel = 0,
      UNKNOWN = 1,
      PRIOR_REQUEST = 2,
      YES = 3,
   }
}
