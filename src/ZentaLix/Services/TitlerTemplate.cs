/*
 * Pairs a template name with its text block names; ToString returns Name so lists show it.
 */
using System.Collections.Generic;

namespace ZentaLix.Services;

public sealed record TitlerTemplate(string Name, List<string> TextBlocks)
{
    public override string ToString() => Name;
}
