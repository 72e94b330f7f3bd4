/*
 * Routes string, object and Control calls through static methods to one shared Dispatcher, each
 * forwarding to one of its dgr overloads with true added.
 */
using System.Windows.Forms;

internal sealed class DispatchFacade
{
	private DispatchFacade()
	{
	}

	public static Dispatcher GetInstance()
	{
		return DispatchFacade.instance;
	}

	public static string Invoke(string text, params object[] args)
	{
		return DispatchFacade.instance.dgr(text, true, args);
	}

	public static void InvokeOn(object target, bool flag, params object[] args)
	{
		DispatchFacade.instance.dgr(target, true, flag, args);
	}

	public static void InvokeOnControl(Control control, bool flag, params object[] args)
	{
		DispatchFacade.instance.dgr(control, true, flag, args);
	}

	/// <summary>
	/// Built once at type initialization, and the private constructor means this is the only
	/// instance the class itself creates.
	/// </summary>
	private static readonly Dispatcher instance = new Dispatcher(StringResolver.ewt(-860031927));
}
