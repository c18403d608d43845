// Stand-in for the report engine (a renderer that cannot be had here). It draws nothing:
// it records what an edit class writes — the form opened, the layers selected, each field
// with its value, the page closed — and prints each closed page as text.
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;

namespace Jalnorex.Pap05.Framework.Report.Engine
{
    /// <summary>The data handed to an edit class.</summary>
    public class OutputInfoItem
    {
        public DataSet Data { get; set; }
    }

    /// <summary>One page: its form, its layers and its fields in the order written.</summary>
    public class Page
    {
        public string Form;
        public bool Open;
        public string Layers = "";
        public List<KeyValuePair<string, object>> Fields = new List<KeyValuePair<string, object>>();
        public bool Closed;

        public object this[string field]
        {
            get
            {
                foreach (var f in Fields) if (f.Key == field) return f.Value;
                return null;
            }
        }
    }

    /// <summary>The engine an edit class writes into.</summary>
    public class EngineBase
    {
        public List<Page> Pages = new List<Page>();
        public TextWriter Output;
        private Page current;

        public EngineBase(TextWriter output = null) { Output = output; }

        public void FormOpen(string form, bool open)
        {
            current = new Page { Form = form, Open = open };
            Pages.Add(current);
        }

        public void LayerSet(string layers) { Current.Layers = layers; }

        public void Text(string field, object value) { Current.Fields.Add(new KeyValuePair<string, object>(field, value)); }

        public void FormClose()
        {
            Current.Closed = true;
            if (Output != null)
            {
                Output.WriteLine("=== " + current.Form + " (layers " + current.Layers + ") ===");
                foreach (var f in current.Fields) Output.WriteLine(f.Key + ": " + f.Value);
                Output.WriteLine("=== end of page ===");
            }
            current = null;
        }

        private Page Current
        {
            get
            {
                if (current == null) throw new InvalidOperationException("no form is open");
                return current;
            }
        }
    }

    /// <summary>The base of every edit class.</summary>
    public abstract class EditBase
    {
        public virtual void OutputEdit(EngineBase Report, OutputInfoItem info) { }
    }
}
