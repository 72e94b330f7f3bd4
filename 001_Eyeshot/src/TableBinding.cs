/*
 * A binding over a Hashtable that passes its context and table to BindingBase unchanged.
 */
using System.Collections;

internal sealed class TableBinding : BindingBase
{
	internal TableBinding(BindingContext context, Hashtable table) : base(context, table)
	{
	}
}
