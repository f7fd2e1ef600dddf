/*
 * Represents a visual model placement. Construction adds a BiasXYZ child through the metadata
 * factory. Code writes a VisualModel element with heading, image complexity and the guid as its
 * name, nests the code of every entry in the items collection, and then closes the element.
 */
using System;
using System.Runtime.InteropServices;
using System.Timers;
using Microsoft.Win32;

using WelnoVex.Flightsim.Enumerations;
using WelnoVex.Flightsim.Types;
using WelnoVex.Flightsim.Scenery.SceneryFile;
using WelnoVex.Flightsim.Common;

namespace WelnoVex.Flightsim.Scenery.SceneryElement
{
    public class VisualModel :SceneryObject.SceneryBase 
    {
        private ImageComplexity imageComplexity = ImageComplexity.NORMAL;
        private Guid guid = new Guid();

        public VisualModel(string objectName, byte[] rawdata, int offset, SceneryObject.SceneryBase parent)
        {
            this.parent = parent;
            this.offset = offset;
            constructor(objectName);
            if (rawdata.Length > 1)
            {
                Decompile(rawdata);
            }
        }
        private void constructor(string objectName)
        {
            this.type = SceneryObjectType.VisualModel;
            this.Constructor(objectName);
            this.compiler = FSCompiler.BGLComp;
            // Children are loaded after the shared setup, so the BiasXYZ entry is added on top of
            // whatever the base class loads.
            this.loadChildren();
        }
        protected override void loadChildren()
        {
            // Base children come first; the BiasXYZ metadata object is appended after them, and
            // treeOrder is set to its name.
            base.loadChildren();
            this.children.Add(MetaDataFactory.New(SceneryObjectType.BiasXYZ,0,1));
            this.treeOrder = "BiasXYZ";
        }
        public double Heading
        {
            get { return this.heading; }
            set { this.heading = value; }
        }
        public ImageComplexity ImageComplexity
        {
            get { return this.imageComplexity; }
            set { this.imageComplexity = value; }
        }
        public Guid Guid
        {
            get { return this.guid; }
            set { this.guid = value; }
        }
        public override string Code(FSVersion compileVersion, FileType fileType)
        {
            XmlCode result = new XmlCode(false);
            result.OpenElement("VisualModel");
            if (fileType == FileType.SDE)
            {
                result.Include(base.Code(compileVersion, fileType));
            }
            result.Attribute("heading", this.heading, false);
            result.Attribute("imageComplexity", this.imageComplexity.ToString(), false);
            // CloseAttribute ends the start tag so that the loop below can nest each item's code
            // inside the element.
            result.CloseAttribute("name", this.guid.ToString());
            // Each item is rendered with the same compile version and file type, so the SDE choice
            // carries down to nested items.
            foreach (SceneryObject.SceneryBase item in this.items)
            {
                result.Include(item.Code(compileVersion, fileType));
            }
            result.CloseElement("VisualModel");
            return result.Output;

        }

        public override SceneryObject.ObjectDraw Draw()
        {
            return base.Draw();
        }


        public override void Decompile(byte[] rawdata)
        {
            base.Decompile(rawdata);
        }
    }
}
