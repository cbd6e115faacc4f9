/*
 * Creates the printing plug-in, sets its display property to 1, and asks for the status of printer
 * 715 on the given port, printing OK or an error text from the returned flag. A refusal raised as
 * BusinessException is printed with its type; other exceptions are not caught.
 */
using System;
using System.Collections.Generic;
using MileLio.Commons.Exceptions;

namespace Ejemplos
{
    /// <summary>
    /// Part 003: the host's part of the printing plug-in, asking the fiscal printer for its status.
    /// </summary>
    internal static class EjemploFiscal
    {
        public static void Run(string puerto)
        {
            var impresion = new MileLio.ImpresionFiscal.ImpresionFiscal();
            impresion.SetCustomizableProperties(new List<Tuple<string, string>> { Tuple.Create("Display [0/1/2]", "1") });
            Console.WriteLine("{0}: estado de la impresora 715 en el puerto '{1}'", impresion.GetDisplayName(), puerto);
            try
            {
                Console.WriteLine("Estado: {0}", impresion.GetStatus("715", puerto) ? "OK" : "con error");
            }
            catch (BusinessException ex)
            {
                Console.WriteLine("Rechazado ({0}): {1}", ex.ExceptionType, ex.Message);
            }
        }
    }
}
