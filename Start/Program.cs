/*
 * Main looks up the first argument in Commands, matching case-sensitively, and returns the exit
 * code from that command's handler. A missing or unknown command prints every command's argument
 * line and returns 2.
 */
using System;
using System.Collections.Generic;

namespace Start
{
    /// <summary>
    /// The program's start: Start.exe COMMAND ARGS. Hands the arguments after the command to its handler.
    /// </summary>
    public static class Program
    {
        class Command
        {
            public string Arguments;
            public Func<string[], int> Run;
            public Command(string arguments, Func<string[], int> run) { Arguments = arguments; Run = run; }
        }

        /// <summary>
        /// The argument text is used only by Usage. The handler receives the argument array with
        /// the command name already removed.
        /// </summary>
        static readonly Dictionary<string, Command> Commands = new Dictionary<string, Command>
        {
            { "holes", new Command("PIECE.nc1", HolesCommand.Run) },
            { "fenice", new Command("PIECE.nc1 MACHINE.par OUT.fnc [CONTRACT] [MARK]", FeniceCommand.Run) },
            { "mis", new Command("CLASS METHOD [ARG...]", MisCommand.Run) },
            { "cope", new Command("list | PATTERNID SIDE [NAME=VALUE...] | read FILE", CopeCommand.Run) },
        };

        public static int Main(string[] args)
        {
            Command command;
            if (args.Length == 0 || !Commands.TryGetValue(args[0], out command))
            {
                Usage();
                return 2;
            }
            // This copy drops the command name. A bare command gives its handler an empty array.
            var rest = new string[args.Length - 1];
            Array.Copy(args, 1, rest, 0, rest.Length);
            return command.Run(rest);
        }

        static void Usage()
        {
            Console.Error.WriteLine("usage: Start.exe COMMAND ARGS");
            foreach (var pair in Commands)
                Console.Error.WriteLine("  Start.exe {0} {1}", pair.Key, pair.Value.Arguments);
        }
    }
}
