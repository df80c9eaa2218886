// Stand-ins for the system data access layer (Interop.SystemDataAccess.SDALayer: the instruments registered
// on this system, kept in an XML file) and the system information library (Interop.SystemInfoLibVB:
// an instrument description written as XML).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace Interop.SystemDataAccess
{
    /// <summary>The system's configuration file: &lt;SystemData&gt;&lt;Instruments&gt;&lt;Instrument&gt;... Each instrument has an ID and Enabled.</summary>
    public class SDALayer
    {
        private readonly string file;
        private readonly XDocument doc;

        public SDALayer(string systemDataFile)
        {
            file = systemDataFile;
            doc = File.Exists(file) ? XDocument.Load(file) : new XDocument(new XElement("SystemData", new XElement("Instruments")));
        }

        /// <summary>The system data file (the system log of the logbook stand-in lies in its folder).</summary>
        public string FileName { get { return file; } }

        private XElement Instruments
        {
            get
            {
                XElement list = doc.Root.Element("Instruments");
                if (list == null) doc.Root.Add(list = new XElement("Instruments"));
                return list;
            }
        }

        /// <summary>The registered instruments as XML: Instruments/Instrument (ID, Enabled, SerialNumber, ...).</summary>
        public string GetInstruments()
        {
            return Instruments.ToString(SaveOptions.DisableFormatting);
        }

        /// <summary>Registers an instrument given as Instrument XML; it gets the next free ID and is enabled. Returns the ID.</summary>
        public int AddInstrument(string instrumentXml)
        {
            XElement instrument = XElement.Parse(instrumentXml);
            int id = Instruments.Elements("Instrument").Select(i => (int?)i.Element("ID") ?? 0).DefaultIfEmpty(0).Max() + 1;
            instrument.Elements("ID").Remove();
            instrument.Elements("Enabled").Remove();
            instrument.AddFirst(new XElement("ID", id), new XElement("Enabled", 1));
            Instruments.Add(instrument);
            return id;
        }

        public void EnableInstrument(string id)
        {
            SetEnabled(id, true);
        }

        public void DisableInstrument(string id)
        {
            SetEnabled(id, false);
        }

        private void SetEnabled(string id, bool enabled)
        {
            XElement instrument = Instruments.Elements("Instrument").FirstOrDefault(i => (string)i.Element("ID") == id.Trim());
            if (instrument == null) throw new ArgumentException("No instrument with ID " + id + " is registered.");
            instrument.SetElementValue("Enabled", enabled ? 1 : 0);
        }

        public void Save()
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)));
            doc.Save(file);
        }
    }
}

namespace Interop.SystemInfoLibVB
{
    public enum Clamshell_
    {
        Clamshell_UnKnown = 0,
        Clamshell_Electrode = 1,
        Clamshell_Pressure = 2,
    }

    public enum InstrumentType_
    {
        InstrumentType_Unknown = 0,
        InstrumentType_A, InstrumentType_B, InstrumentType_C, InstrumentType_D,
        InstrumentType_E, InstrumentType_F, InstrumentType_G, InstrumentType_H,
    }

    public class Board
    {
        public int ID { get; set; }
        public string Manufacturer { get; set; }
        public string Revision { get; set; }
        public string SerialNumber { get; set; }
        public string Type_ { get; set; }
    }

    public class BoardList : List<Board>
    {
        public Board AddNew()
        {
            var board = new Board();
            Add(board);
            return board;
        }
    }

    public class Boards
    {
        private readonly BoardList board = new BoardList();
        public BoardList Board { get { return board; } }
    }

    /// <summary>An instrument's description, written by ToXml as an Instrument element.</summary>
    public class Instrument
    {
        private readonly Boards boards = new Boards();

        public Clamshell_ Clamshell { get; set; }
        public string FirmwareVersion { get; set; }
        public string FriendlyName { get; set; }
        public InstrumentType_ InstrumentType { get; set; }
        public string SerialNumber { get; set; }
        public Boards Boards { get { return boards; } }

        /// <summary>
        /// The instrument as XML. formatting and eolType are the XML library's enums (LtXmlComLib4):
        /// an indented formatting indents; an LF end-of-line type uses LF, any other CRLF.
        /// </summary>
        public string ToXml(bool includeDocHeader, object formatting, object eolType, object namespaces)
        {
            var element = new XElement("Instrument",
                new XElement("SerialNumber", SerialNumber ?? ""),
                new XElement("FriendlyName", FriendlyName ?? ""),
                new XElement("FirmwareVersion", FirmwareVersion ?? ""),
                new XElement("InstrumentType", InstrumentType.ToString()),
                new XElement("Clamshell", Clamshell.ToString()),
                new XElement("Boards", boards.Board.Select(b => new XElement("Board",
                    new XElement("ID", b.ID), new XElement("Manufacturer", b.Manufacturer ?? ""),
                    new XElement("Revision", b.Revision ?? ""), new XElement("SerialNumber", b.SerialNumber ?? ""),
                    new XElement("Type", b.Type_ ?? "")))));
            bool indent = formatting != null && formatting.ToString().IndexOf("Indent", StringComparison.OrdinalIgnoreCase) >= 0;
            string xml = element.ToString(indent ? SaveOptions.None : SaveOptions.DisableFormatting);
            string eol = eolType != null && eolType.ToString().EndsWith("LF", StringComparison.OrdinalIgnoreCase)
                && !eolType.ToString().EndsWith("CRLF", StringComparison.OrdinalIgnoreCase) ? "\n" : "\r\n";
            xml = xml.Replace("\r\n", "\n").Replace("\n", eol);
            return includeDocHeader ? "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + eol + xml : xml;
        }
    }
}
