/*
 * Read-only lookup lists of basic reference data, such as services, extra services, service
 * variants, postal products, postcodes, area codes, time windows, waste types, currencies,
 * countries and enumerations. Each method takes no arguments and returns the whole list, and two
 * of them return the same sclsBOFelsorolasok type.
 */
using Cimiratkitolto.Model;
using ClsStr1;
using System.Collections.Generic;

namespace Cimiratkitolto.DataRepository
{
    public interface IAlapAdatRepository
    {
        IList<sclsSzolgaltatas> ListsclsSzolgaltatas();
        IList<sclsKulonSzolg> ListsclsKulonSzolg();
        IList<sclsSzolgValtozat> ListsclsSzolgValtozat();
        IList<sclsPostaiTermek> ListsclsPostaiTermek();
        IList<IrszamEntity> ListIrszam();
        IList<sclsKorzetSzam> ListKorzetSzam();
        IList<sclsTipusXSzolg> ListsclsTipusXSzolg();
        IList<sclsIdoablak> ListsclsIdoablakok();
        IList<sclsHulladek> ListsclsHulladekok();
        IList<sclsValuta> ListsclsValutak();
        IList<sclsValasztas> ListsclsValasztasok();
        IList<sclsOrszag> ListsclsOrszagok();
        IList<sclsBOFelsorolasok> ListsclsBOFelsorolasok();
        IList<sclsBOFelsorolasok> ListMeretekSclsBOFelsorolasok();
        IList<ValasztasEntity> ListValasztas();
    }
}
