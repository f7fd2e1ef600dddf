namespace WelnoVex.Flightsim.Enumerations {
   public enum ImageComplexity {
      VERY_SPARSE = 0,
      SPARSE = 1,
      NORMAL = 2,
      DENSE = 3,
      VERY_DENSE = 4,
      EXTREMELY_DENSE = 5,
   }

   /// <summary>
   /// The values are the building type codes that SceneryObject also switches on.
   /// </summary>
   public enum BuildingRoof {
      FLAT = 4,
      RIDGE = 6,
      PEAKED = 7,
      SLANT = 8,
   }

   public enum BeaconType {
      CIVILIAN,
      MILITARY,
   }

   public enum BeaconBaseType {
      AIRPORT,
      HELIPORT,
      SEA_BASE,
   }

   public enum WeatherTriggerType {
      RIDGE_LIFT = 1,
      NONDIRECTIONAL_TURBULENCE = 2,
      DIRECTIONAL_TURBULENCE = 3,
      THERMAL = 4,
   }
}
