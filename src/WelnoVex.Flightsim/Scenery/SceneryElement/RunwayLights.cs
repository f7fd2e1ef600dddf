/*
 * Models runway lighting. Setting Bgl splits one flag byte into an edge level, a centre level and
 * a red-centre switch. The three properties let those values be edited, and Code writes them as a
 * Lights XML element. Unlike its siblings, the constructor takes no raw data, so the byte has to
 * be assigned through Bgl.
 */
using System;
using System.ComponentModel;
using WelnoVex.General;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Scenery.SceneryObject;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
    public class RunwayLights : SceneryBase
    {
        public RunwayLights(string objectName, SceneryBase parent)
        {
            this.parent = parent;

            constructor(objectName);
        }
        private void constructor(string objectName)
        {
            type = SceneryObjectType.RunwayLights;
            Constructor(objectName);

            compiler = FSCompiler.BGLComp;
        }
    /*------------------------------------------------------------------------------------------------*/

/*
    Required Elements:
    <Lights /> The lights element 
*/
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode xml = new XmlCode(false);
            xml.OpenElement("Lights");
            // Base scenery XML is included only for SDE files.
            if(fileType==FileType.SDE) xml.Include(base.Code(compileVersion, fileType));

            // Levels are written as enum names, for example "HIGH", in center, edge, centerRed
            // order.
            xml.Attribute("center", centerLights.ToString(), false);
            xml.Attribute("edge", edgeLights.ToString(), false);
            xml.CloseElement("centerRed", centerRed);
            
            return xml.Output;
        }
    /*------------------------------------------------------------------------------------------------*/
        public override ObjectDraw Draw()
        {
            throw new Exception("The method or operation is not implemented.");
        }
    /*------------------------------------------------------------------------------------------------*/
        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
        }
/*************************************************************************************************
 *  PROPERTIES
 *************************************************************************************************/ 
        [Browsable(false)]
        public byte Bgl
        {
            get
            {
                return data;
            }
            set
            {
                // The byte is kept as given and is not rebuilt from the properties. The getter
                // therefore returns the last assigned byte, even after EdgeLights, CenterLights or
                // CenterRed change.
                data = value;

                Flags flags = new Flags();

                // Positions 0 and 1 give the edge level and positions 2 and 3 the centre level,
                // each read as a pair. Neither set is NONE, only the first set is LOW, only the
                // second set is MEDIUM, and both set is HIGH. Position 4 is the red-centre flag.
                bool edgeF1 = flags.Get(data, 0);
                bool edgeF2 = flags.Get(data, 1);

                bool centerF1 = flags.Get(data, 2);
                bool centerF2 = flags.Get(data, 3);

                // Edge Lights
                edgeLights = RunwayLightType.NONE;
                // Example: a byte with positions 1, 2 and 4 set gives edge MEDIUM, centre LOW and
                // CenterRed true.
                if(edgeF1 && !edgeF2) edgeLights = RunwayLightType.LOW;
                if(!edgeF1 && edgeF2) edgeLights = RunwayLightType.MEDIUM;
                if(edgeF1 && edgeF2) edgeLights = RunwayLightType.HIGH;

                // Center Lights
                centerLights = RunwayLightType.NONE;
                if(centerF1 && !centerF2) centerLights = RunwayLightType.LOW;
                if(!centerF1 && centerF2) centerLights = RunwayLightType.MEDIUM;
                if(centerF1 && centerF2) centerLights = RunwayLightType.HIGH;

                centerRed = flags.Get(data, 4);              
            }
        }

        [Category("Lights")]
        public RunwayLightType EdgeLights 
        {
            get{return edgeLights;} 
            set{edgeLights = value;}
        }

        [Category("Lights")]
        public RunwayLightType CenterLights
        {
            get{return centerLights;} 
            set{centerLights = value;}
        }

        [Category("Lights")]
        public bool CenterRed
        {
            get{return centerRed;} 
            set{centerRed = value;}
        }

        byte data;
        RunwayLightType edgeLights;
        RunwayLightType centerLights;
        bool centerRed;
    }
}
