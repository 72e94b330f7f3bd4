/*
 * Each entry point forwards to static bootstrap calls, and RunLoggingAndTimers runs
 * LogBootstrap.eps before TimerBootstrap.efj.
 */
using System.Runtime.CompilerServices;

internal class Module
{
	[SpecialName]
	internal static void RunAedStartup()
	{
		ConfigLoader.khc();
	}

	[SpecialName]
	internal static void RunLoggingAndTimers()
	{
		LogBootstrap.eps();
		TimerBootstrap.efj();
	}

	[SpecialName]
	internal static void RunSchemaSetup()
	{
		SchemaBootstrap.gxu();
	}
}
