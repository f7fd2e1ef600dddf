namespace WelnoVex.Flightsim.Enumerations {
   /// <summary>
   /// The names are load-bearing: ObjectFactory, MetaDataFactory and the tree order strings match
   /// them as text, and an object's default name is its type name.
   /// </summary>
   public enum SceneryObjectType {
      Unknown,
      Airport,
      AltitudeSampleLocation,
      Approach,
      ApproachLeg,
      ApproachLights,
      Apron,
      ApronEdgeLights,
      Arc,
      AttachedObject,
      BankShear,
      Beacon,
      BiasVertex,
      BiasXYZ,
      BlastFence,
      BlastPad,
      Boundary,
      BoundaryFence,
      BoundaryStart,
      Circle,
      Com,
      DME,
      DeleteAirport,
      DeleteFrequency,
      DeleteRunway,
      DeleteStart,
      DmeArc,
      EdgeLights,
      Effect,
      ExclusionRectangle,
      ExtrusionBridge,
      FlatRoofBuilding,
      FuelTrigger,
      GenericBuilding,
      Geopol,
      GlideSlope,
      Helipad,
      Ils,
      Jetway,
      LibraryObject,
      Line,
      Marker,
      MissedApproachLeg,
      ModelData,
      MultiSidedBuilding,
      NameList,
      Ndb,
      OffsetThreshold,
      Origin,
      Overrun,
      PeakedRoofBuilding,
      PolylineObjectPlacement,
      PolylinePoint,
      PyramidalBuilding,
      RidgeRoofBuilding,
      Route,
      Runway,
      RunwayAlias,
      RunwayLights,
      RunwayMarkings,
      RunwayStart,
      SceneryFile,
      SceneryObject,
      Services,
      SlantRoofBuilding,
      Start,
      TaxiwayName,
      TaxiwayNames,
      TaxiwayParking,
      TaxiwayParkings,
      TaxiwayPath,
      TaxiwayPaths,
      TaxiwayPoint,
      TaxiwayPoints,
      TaxiwaySign,
      TaxiwaySigns,
      TimeZone,
      Tower,
      TowerObject,
      Transition,
      TransitionLeg,
      Trigger,
      Vasi,
      Vertex,
      VisualModel,
      Vor,
      Waypoint,
      WeatherTrigger,
      Windsock,
   }

   /// <summary>
   /// The values are the simulator versions; SceneryBase compares them with the minimum version of
   /// each child type (9 or 10).
   /// </summary>
   public enum FSVersion {
      UNKNOWN = 0,
      FS9 = 9,
      FSX = 10,
   }

   public enum DataType {
      Byte,
      Word,
      DWord,
      Float,
      Guid,
      PackedByte,
      PackedWord,
      PackedDWord,
      String,
   }

   public enum ObjectChangedType {
      Created,
   }

   public enum PrintTextType {
      Bgl,
      XML,
      SDE,
   }

   public enum DistanceUnits {
      Meters,
      Feet,
      NauticalMiles,
   }

   public enum DimensionUnits {
      Meters,
      Feet,
   }

   public enum CoordinateUnits {
      DDM,
      Decimal,
   }

   /// <summary>
   /// FSAltitude tests the setting against 0 for meters.
   /// </summary>
   public enum AltitudeUnits {
      Meters = 0,
      Feet = 1,
   }
}
