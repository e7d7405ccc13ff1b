/*
 * Defines a licensing limit that, on each validation, chooses a message from two checks on the
 * context and then leaves the result to the base limit. Its XML extras write nothing, and reading
 * them is passed to an inherited reader.
 */
using System.Collections.Generic;
using System.Xml;
using DeployLX.Licensing.v5;

sealed class ValidationLimit : Limit
{
    /// <summary>
    /// Shared by every instance and returned unchanged by Keys. Each message GetIdentity can return
    /// comes from one of these lookups.
    /// </summary>
    static readonly List<string> knownKeys = new List<string>
        {
            oq.dey(-395315160),
            oq.dey(-395315186),
            oq.dey(-395314716),
            oq.dey(-395314730),
            oq.dey(-395314752),
        };
    /// <summary>
    /// Stays null until the first validation, and Message falls back to the first key's lookup
    /// until then.
    /// </summary>
    string currentMessage;

    public ValidationLimit()
    {
    }

    public override string FormatLabel()
    {
        return he.btg(oq.dey(-395314758), new object[0]);
    }

    public override string Category()
    {
        return oq.dey(-395314814);
    }

    public override string Message()
    {
        return this.currentMessage ?? oq.dey(-395315160);
    }

    public override IList<string> Keys()
    {
        return knownKeys;
    }

    public override ValidationResult __n2f0e55addf9e54ea1d86d593(tg context)
    {
        this.currentMessage = GetIdentity(context);
        return base.__n2f0e55addf9e54ea1d86d593(context);
    }

    /// <summary>
    /// The checks run in order: if the first holds it wins, a failed second check gives the
    /// fallback message, and otherwise the third is used.
    /// </summary>
    static string GetIdentity(tg k)
    {
        if (k.dvq())
            return oq.dey(-395314752);
        else if (!k.dvr())
            return oq.dey(-395315160);
        else
            return oq.dey(-395315186);
    }

    protected override bool WriteExtras(XmlWriter writer, ds state)
    {
        // Writes nothing and reports success.
        return true;
    }

    protected override bool ReadExtras(XmlReader reader)
    {
        return this.ghk(reader);
    }

    public sealed class EmptyState
    {
        public EmptyState()
        {
        }
    }
}
