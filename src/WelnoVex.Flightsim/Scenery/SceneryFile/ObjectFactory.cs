/*
 * Builds a new scenery object from its type name and returns it as a SceneryBase. The type can be
 * given as a SceneryObjectType value or as a string. The enum overload converts the value with
 * ToString and hands it to the string overload, so both paths go through one switch. Each case
 * passes the name, raw bytes, BGL offset and parent to the chosen class's constructor, and some
 * classes also get a SceneryObjectType or an index. The factory neither parses nor slices the
 * bytes: in the DeleteRunway, TaxiPathCollection and Services constructors, decoding starts only
 * when rawdata is longer than one byte.
 */
using System;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using AirportRecord = WelnoVex.Flightsim.Scenery.SceneryObject.AirportRecord;

namespace WelnoVex.Flightsim.Scenery.SceneryFile
{
    /// <summary>
    /// Creates scenery objects by type name, so that each type is built with the constructor
    /// arguments it needs.
    /// </summary>
    public static class ObjectFactory
    {
        /// <summary>
        /// Produces a new scencery object of the type specified
        /// </summary>
        /// <param name="newType">Enumerations.SceneryObjectType</param>
        /// <param name="newName">Name to be given to the object.  Defaults to type if not specified </param>
        /// <param name="rawdata">Byte array of raw data or 'Empty'</param>
        /// <returns>an initialised instance as a SceneryBase type</returns>
        public static SceneryBase New(SceneryObjectType newType,
                                      string newName,
                                      byte[] rawdata,
                                      int offset,
                                      SceneryBase parent )
        {
            // Enum ToString gives the member's name, so this overload reaches a case only when
            // that name matches a label exactly; for example, SceneryObjectType.DeleteRunway
            // becomes "DeleteRunway" and lands on the DeleteRunway case. The empty-name fallback
            // in the string overload applies here too, so an empty newName becomes the enum
            // member's name.
            return New(newType.ToString(),
                        newName,
                        rawdata,
                        offset,
                        parent);
        }

        /// <summary>
        /// Produces a new scencery object of the specified embedded type.  The
        /// Embedded type must be a member of the Enumerations.SceneryObjectType
        /// enumeration
        /// </summary>
        /// <param name="newType">Embedded type</param>
        /// <param name="newName">Name to be given to the object</param>
        /// <param name="rawdata">Byte array of raw data or Empty</param>
        /// <param name="offset">BGL byte offset</param>
        public static SceneryBase New(string newType,
                                      string newName,
                                      byte[] rawdata,
                                      int offset,
                                      SceneryBase parent)
        {
            // An empty name is replaced by the type string; newName must not be null or Length
            // throws.
            if (newName.Length == 0) newName = newType;


            // Some names share one class and pass their own SceneryObjectType: Vor and Ils both
            // make a Vor, the three runway extensions share RunwayExtension, and the three leg
            // kinds share Leg.
            switch (newType)
            {
                // A switch on a string compares ordinally and is case-sensitive, so "airport" or
                // "AIRPORT" would not match here and would fall through to the default throw.
                case "Airport":
                    // The bytes and offset are handed on unchanged, and no length is checked here.
                    // Callers with no data pass an empty array rather than null, because the
                    // constructors shown read rawdata.Length straight away.
                    return new Airport(newName, rawdata, offset, parent);
                case "Vor":
                    return new Vor(newName, SceneryObjectType.Vor, rawdata, offset, parent);
                case "Ndb":
                    return new Ndb(newName, rawdata, offset, parent);
                case "Marker":
                    return new Marker(newName, rawdata, offset, parent);
                case "Boundary":
                    return new Boundary(newName, rawdata, offset, parent);
                case "Waypoint":
                    return new Waypoint(newName, rawdata, offset, parent);
                case "Geopol":
                    return new Geopol(newName, rawdata, offset, parent);
                case "ExclusionRectangle":
                    // Each case returns at once, so no label falls through to the next, and each
                    // type name maps to exactly one constructor call.
                    return new ExclusionRectangle(newName, rawdata, offset, parent);
                // The type name ModelData creates a Model.
                case "ModelData":
                    return new Model(newName, rawdata, offset, parent);
                // The namespace WelnoVex.Flightsim.Scenery.SceneryObject also contains a class
                // named SceneryObject. The class is therefore written with its namespace in front
                // so the name is not read as the namespace.
                case "SceneryObject":
                    return new SceneryObject.SceneryObject(newName, rawdata, offset, parent);
                case "BiasXYZ":
                    return new BiasXYZ(newName, rawdata, offset, parent);
                case "Beacon":
                    return new Beacon(newName, rawdata, offset, parent);
                case "Effect":
                    return new Effect(newName, rawdata, offset, parent);
                case "ExtrusionBridge":
                    return new ExtrusionBridge(newName, rawdata, offset, parent);
                case "FlatRoofBuilding":
                    return new FlatRoofBuilding(newName, rawdata, offset, parent);
                case "RidgeRoofBuilding":
                    return new RidgeRoofBuilding(newName, rawdata, offset, parent);
                case "PeakedRoofBuilding":
                    return new PeakedRoofBuilding(newName, rawdata, offset, parent);
                case "SlantRoofBuilding":
                    return new SlantRoofBuilding(newName, rawdata, offset, parent);
                case "PyramidalBuilding":
                    return new PyramidalBuilding(newName, rawdata, offset, parent);
                case "MultiSidedBuilding":
                    return new MultiSidedBuilding(newName, rawdata, offset, parent);
                case "LibraryObject":
                    return new LibraryObject(newName, rawdata, offset, parent);
                case "Trigger":
                    return new Trigger(newName, rawdata, offset, parent);
                // These classes live in WelnoVex.Flightsim.Scenery.SceneryElement, which has no
                // using directive in this file. The short SceneryElement prefix resolves because
                // this file's namespace sits beside it under WelnoVex.Flightsim.Scenery.
                case "FuelTrigger":
                    return new SceneryElement.FuelTrigger(newName, rawdata, offset, parent);
                case "WeatherTrigger":
                    return new SceneryElement.WeatherTrigger(newName, rawdata, offset, parent);
                case "AttachedObject":
                    return new AttachedObject(newName, rawdata, offset, parent);
                case "Windsock":
                    return new Windsock(newName, rawdata, offset, parent);
                // AirportRecord is the alias declared at the top of the file for the AirportRecord
                // namespace, so AirportRecord.Runway names the Runway class in that namespace.
                case "Runway":
                    return new AirportRecord.Runway(newName, rawdata, offset, parent);
                case "Helipad":
                    return new AirportRecord.Helipad(newName, rawdata, offset, parent);
                case "Start":
                    return new AirportRecord.Start(newName, rawdata, offset, parent);
                case "Com":
                    return new AirportRecord.Com(newName, rawdata, offset, parent);
                case "Jetway":
                    return new AirportRecord.Jetway(newName, rawdata, offset, parent);
                // Both fence names build the same Fence class; only the SceneryObjectType passed
                // in tells a blast fence from a boundary fence.
                case "BlastFence":
                    return new AirportRecord.Fence(newName,
                                        SceneryObjectType.BlastFence,
                                        rawdata, offset, parent);
                case "BoundaryFence":
                    return new AirportRecord.Fence(newName,
                                        SceneryObjectType.BoundaryFence,
                                        rawdata, offset, parent);
                case "DeleteAirport":
                    // DeleteAirport always passes the fixed version string "FSX" to AirportDelete.
                    return new AirportRecord.AirportDelete(newName, rawdata, "FSX", offset, parent);
                // The name given to DeleteRunway has already had the empty-name fallback applied,
                // so an empty name arrives here as "DeleteRunway". The constructor then sets its
                // own type and compiler.
                case "DeleteRunway":
                    return new SceneryElement.DeleteRunway(newName, rawdata, offset, parent);
                case "DeleteStart":
                    return new SceneryElement.DeleteStart(newName, rawdata, offset, parent);
                case "DeleteFrequency":
                    return new SceneryElement.DeleteFrequency(newName, rawdata, offset, parent);
                case "Tower":
                    return new AirportRecord.Tower(newName, rawdata, offset, parent);
                // TowerObject creates a plain SceneryObject, the same as SceneryObject does.
                case "TowerObject":
                    return new SceneryObject.SceneryObject(newName, rawdata, offset, parent);
                case "Services":
                    return new Services(newName, rawdata, offset, parent);
                case "OffsetThreshold":
                    return new SceneryElement.RunwayExtension(newName,
                                    SceneryObjectType.OffsetThreshold,
                                    rawdata, offset, parent);
                case "BlastPad":
                    return new SceneryElement.RunwayExtension(newName,
                                    SceneryObjectType.BlastPad,
                                    rawdata, offset, parent);
                case "Overrun":
                    return new SceneryElement.RunwayExtension(newName,
                                    SceneryObjectType.Overrun,
                                    rawdata, offset, parent);
                // The label is the plural "ApproachLights", while the class built is
                // ApproachLight; a caller passing the singular name would hit the default throw.
                case "ApproachLights":
                    return new SceneryElement.ApproachLight(newName,                                    
                                    rawdata, offset, parent);
                case "Vasi":
                    return new SceneryElement.Vasi(newName, rawdata, offset, parent);
                case "Ils":
                    return new Vor(newName,
                                    SceneryObjectType.Ils,
                                    rawdata, offset, parent);
                case "GlideSlope":
                    return new SceneryElement.GlideSlope(newName,
                                                        rawdata, offset, parent);
                // The labels differ in letter case: "DME" is all capitals but "DmeArc" is not, and
                // because matching is case-sensitive each must be passed exactly as written.
                case "DME":
                    return new SceneryElement.DME(newName, rawdata, offset, parent);
                case "VisualModel":
                    return new SceneryElement.VisualModel(newName, rawdata, offset, parent);
                // Runway markings and lights take no raw data or offset, so any bytes given for
                // them are ignored.
                case "RunwayMarkings":
                    return new SceneryElement.RunwayMarkings(newName, parent);
                case "RunwayLights":
                    return new SceneryElement.RunwayLights(newName, parent);
                case "Approach":
                    return new AirportRecord.Approach(newName, rawdata, offset, parent);
                case "ApproachLeg":
                    return new SceneryElement.Leg(newName,
                                        SceneryObjectType.ApproachLeg,
                                        rawdata, offset, parent);
                case "MissedApproachLeg":
                    return new SceneryElement.Leg(newName,
                                        SceneryObjectType.MissedApproachLeg,
                                        rawdata, offset, parent);
                // A Transition gets its own class, while its legs come in through the
                // TransitionLeg case as a Leg.
                case "Transition":
                    return new SceneryElement.Transition(newName, rawdata, offset, parent);
                case "TransitionLeg":
                    return new SceneryElement.Leg(newName,
                                        SceneryObjectType.TransitionLeg,
                                        rawdata, offset, parent);
                case "DmeArc":
                    return new SceneryElement.DMEArc(newName, rawdata, offset, parent);
                // The taxiway path collection makes its TaxiwayPath children itself by calling
                // their constructor directly, not through this factory. It skips an 8-byte header
                // and takes 20-byte slices; with a count of 2, the children get offsets offset+8
                // and offset+28.
                case "TaxiwayPoints":
                    return new AirportRecord.TaxiPointCollection(newName, rawdata, offset, parent);
                // The single taxiway point, parking and name records get index 0 here; collections
                // that build them from a record can pass the real index.
                case "TaxiwayPoint":
                    return new AirportRecord.TaxiwayPoint(newName, 0, rawdata, offset, parent);
                case "TaxiwayParkings":
                    return new AirportRecord.TaxiParkingCollection(newName, rawdata, offset, parent);
                case "TaxiwayParking":
                    return new AirportRecord.TaxiwayParking(newName, 0, rawdata, offset, parent);
                case "TaxiwayNames":
                    return new AirportRecord.TaxiNameCollection(newName, rawdata, offset, parent);
                case "TaxiwayName":
                    return new AirportRecord.TaxiwayName(newName, 0, rawdata, offset, parent);
                case "TaxiwayPaths":
                    return new AirportRecord.TaxiPathCollection(newName, rawdata, offset, parent);
                // Unlike the point, parking and name records, TaxiwayPath takes no index argument,
                // so its constructor call has the same shape as most other cases.
                case "TaxiwayPath":
                    return new AirportRecord.TaxiwayPath(newName, rawdata, offset, parent);
                case "TaxiwaySigns":
                    return new AirportRecord.TaxiSignCollection(newName, rawdata, offset, parent);
                case "TaxiwaySign":
                    return new AirportRecord.TaxiwaySign(newName, rawdata, offset, parent);
                case "Apron":
                    return new AirportRecord.Apron(newName, rawdata, offset, parent);
                // Vertex and BiasVertex are two separate classes, each reached only through its
                // own label.
                case "Vertex":
                    return new SceneryElement.Vertex(newName, rawdata, offset, parent);
                case "BiasVertex":
                    return new SceneryElement.BiasVertex(newName, rawdata, offset, parent);
                case "ApronEdgeLights":
                    return new AirportRecord.ApronEdgeLightCollection(newName, rawdata, offset, parent);
                case "EdgeLights":
                    return new AirportRecord.EdgeLights(newName, rawdata, offset, parent);
                case "Route":
                    return new SceneryElement.Route(newName, rawdata, offset, parent);
                case "AltitudeSampleLocation":
                    return new SceneryElement.AltitudeSampleLocation(newName, rawdata, offset, parent);
                case "PolylineObjectPlacement":
                    return new SceneryElement.PolylineObjectPlacement(newName, rawdata, offset, parent);
                case "PolylinePoint":
                    return new SceneryElement.PolylinePoint(newName, rawdata, offset, parent);
                case "BoundaryStart":
                    return new SceneryElement.BoundaryStart(newName, rawdata, offset, parent);
                case "Arc":
                    return new SceneryElement.Arc(newName, rawdata, offset, parent);
                case "Line":
                    return new SceneryElement.Line(newName, rawdata, offset, parent);
                case "Circle":
                    return new SceneryElement.Circle(newName, rawdata, offset, parent);
                case "Origin":
                    return new SceneryElement.Origin(newName, rawdata, offset, parent);
                // A record with no class of its own can only be kept as an object by passing
                // "Unknown" explicitly; any other unlisted name goes to the default case.
                case "Unknown":
                    return new UnknownObject(newName, rawdata, offset, parent);
                // Any name not listed here throws, so a new type needs its own case added.
                default:
                    // The error is a plain System.Exception whose message includes the type string
                    // that failed to match. Callers cannot tell it apart from other failures by
                    // exception type, only by its message.
                    throw new System.Exception("Object type " + newType + " not recognized.  It may not be implemented in this build.");

            }
        }
    }
}
