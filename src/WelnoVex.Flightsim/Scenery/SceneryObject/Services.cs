using System;
using System.ComponentModel;
using WelnoVex.Flightsim;
using WelnoVex.Flightsim.Common;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Scenery.SceneryFile;

namespace WelnoVex.Flightsim.Scenery.SceneryObject
{
    public class Services : SceneryBase
    {
        /// <summary>
        /// Each fuel field maps to one two-bit field of the packed flags: av073 at bits 0–1, av087
        /// at bits 2–3, and so on up to jet5 at bits 24–25. Each also maps to one Fuel element
        /// whose type attribute is the matching label in Code.
        /// </summary>
        private FuelAvailability av073;
        private FuelAvailability av087;
        private FuelAvailability av100;
        private FuelAvailability av130;
        private FuelAvailability av145;
        private FuelAvailability mogas;
        private FuelAvailability jet;
        private FuelAvailability jeta;
        private FuelAvailability jeta1;
        private FuelAvailability jetap;
        private FuelAvailability jetb;
        private FuelAvailability jet4;
        private FuelAvailability jet5;
        private bool onAirport;
        /// <summary>
        /// The ident starts as a new FSIdent object, and AirportIdent reads and writes only its ID.
        /// </summary>
        private FSIdent airportIdent = new FSIdent(true);            

        public Services(string objectName,
                                 byte[] rawdata, int offset,
                                 SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;

            // Do the base constructor stuff
            constructor(objectName);

            // Decompile the data if supplied
            if (rawdata.Length > 1) Decompile(rawdata);
        }

        /// <summary>
        /// An empty objectName makes the object's name the text of its type; any other string is
        /// used as given.
        /// </summary>
        private void constructor(string objectName)
        {
            type = SceneryObjectType.Services;

            if (objectName != string.Empty)
            {
                name = objectName; 
            }
            else
            {
                name = type.ToString();
            }

            compiler = FSCompiler.BGLComp;
        }
        
        #region Properties

        [Category("Location"),ReadOnly(true)]
        public string AirportIdent
        {
            get { return airportIdent.ID; }
            set { airportIdent.ID = value; }
        }

        [Category("Debug"), ReadOnly(true)]
        public bool OnAirport
        {
            get { return onAirport; }
            set { onAirport = value; }
        }

        [Category("Services")]
        public FuelAvailability AV073
        {
            get { return av073; }
            set { av073= value; }
        }

        [Category("Services")]
        public FuelAvailability AV087
        {
            get { return av087; }
            set { av087= value; }
        }

        [Category("Services")]
        public FuelAvailability AV100
        {
            get { return av100; }
            set { av100= value; }
        }

        [Category("Services")]
        public FuelAvailability AV130
        {
            get { return av130; }
            set { av130= value; }
        }

        [Category("Services")]
        public FuelAvailability AV145
        {
            get { return av145; }
            set { av145= value; }
        }

        [Category("Services")]
        public FuelAvailability MOGAS
        {
            get { return mogas; }
            set { mogas = value; }
        }
        
        [Category("Services")]
        public FuelAvailability JET
        {
            get { return jet; }
            set { jet= value; }
        }

        [Category("Services")]
        public FuelAvailability JETA
        {
            get { return jeta; }
            set { jeta= value; }
        }

        [Category("Services")]
        public FuelAvailability JETA1
        {
            get { return jeta1; }
            set { jeta1= value; }
        }

        [Category("Services")]
        public FuelAvailability JETAP
        {
            get { return jetap; }
            set { jetap= value; }
        }

        [Category("Services")]
        public FuelAvailability JETB
        {
            get { return jetb; }
            set { jetb= value; }
        }

        [Category("Services")]
        public FuelAvailability JET4
        {
            get { return jet4; }
            set { jet4= value; }
        }

        [Category("Services")]
        public FuelAvailability JET5
        {
            get { return jet5; }
            set { jet5= value; }
        }

        #endregion        . 

        /// <summary>
        /// Checks every fuel field in declaration order and appends a Fuel element for each one
        /// that is not NoFuel. Each element carries the fixed type label and the enum name as its
        /// availability. The base class's code is not included.
        /// </summary>
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            // Tracks whether any Fuel element was added, so a record with all thirteen types at
            // NoFuel yields an empty string instead of the builder's output.
            bool optionsWritten = false;

            XmlCode xml = new XmlCode(false);

            // Each block opens its own Fuel element and closes it with the availability value, so
            // the output is a run of sibling elements, one per available type.
            if (av073 != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "73", false);
                xml.CloseElement("availability", av073.ToString());
            }

            if (av087 != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "87", false);
                xml.CloseElement("availability", av087.ToString());
            }

            if (av100 != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "100", false);
                xml.CloseElement("availability", av100.ToString());
            }

            if (av130 != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "130", false);
                xml.CloseElement("availability", av130.ToString());
            }

            if (av145 != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "145", false);
                xml.CloseElement("availability", av145.ToString());
            }

            if (mogas != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                // From MOGAS on, the type label is the fuel's name in capitals rather than a
                // number.
                xml.Attribute("type", "MOGAS", false);
                xml.CloseElement("availability", mogas.ToString());
            }

            if (jet != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "JET", false);
                xml.CloseElement("availability", jet.ToString());
            }

            if (jeta != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "JETA", false);
                xml.CloseElement("availability", jeta.ToString());
            }

            if (jeta1 != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "JETA1", false);
                xml.CloseElement("availability", jeta1.ToString());
            }

            if (jetap != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "JETAP", false);
                xml.CloseElement("availability", jetap.ToString());
            }

            if (jetb != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "JETB", false);
                xml.CloseElement("availability", jetb.ToString());
            }

            if (jet4!= FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "JET4", false);
                xml.CloseElement("availability", jet4.ToString());
            }

            if (jet5 != FuelAvailability.NoFuel)
            {

                optionsWritten = true;
                xml.OpenElement("Fuel");
                xml.Attribute("type", "JET5", false);
                xml.CloseElement("availability", jet5.ToString());
            }

            if (!optionsWritten) return string.Empty;
            else return xml.Output;
        }

        /// <summary>
        /// Adds nothing to the base drawing.
        /// </summary>
        public override ObjectDraw Draw()
        {
            return base.Draw();
        }


        /// <summary>
        /// Runs the base decoding first, then reads the availability of all thirteen fuel types
        /// from a single 32-bit value; bits 26 to 31 of that value are never read.
        /// </summary>
        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);

            // The packed flags are the first four bytes of rawdata, read by BitConverter in the
            // machine's byte order.
            uint fuelFlags = System.BitConverter.ToUInt32(rawdata,0);

            // Parse the bits into fuel entries, two bits per fuel type
            FuelAvailability[] fuel = new FuelAvailability[13];
            // The mask starts over bits 0–1 and moves two bits left on each pass, so at pass i it
            // covers bits 2i and 2i+1; at the last pass, i = 12, it is 0x03000000.
            int mask = 0x0003;
            int temp;
            for (int i=0;i<fuel.Length;i++)
            {
                // A field of zero is skipped and leaves fuel[i] at the enum's value 0. For
                // example, flags 0x0000000C give 0 at i = 0; at i = 1 the mask 0x0C keeps 0x0C,
                // which shifts right by 2 to 3, so fuel[1], and later av087, becomes
                // (FuelAvailability)3.
                if ((temp = (int)(fuelFlags & mask)) != 0)
                {
                    // The shift moves the masked field down to bits 0–1, so the value here is
                    // always 1, 2 or 3.
                    temp >>= (i * 2);
                    fuel[i] = (FuelAvailability)temp;
                }
                mask <<= 2;
            }

            // The array index decides which two-bit field feeds which fuel type, so this order
            // fixes the mapping from bits to fields.
            av073 = fuel[0];
            av087 = fuel[1];
            av100 = fuel[2];
            av130 = fuel[3];
            av145 = fuel[4];
            mogas = fuel[5];
            jet = fuel[6];
            jeta = fuel[7];
            jeta1 = fuel[8];
            jetap = fuel[9];
            jetb = fuel[10];
            jet4 = fuel[11];
            jet5 = fuel[12];

        }
    }
}
