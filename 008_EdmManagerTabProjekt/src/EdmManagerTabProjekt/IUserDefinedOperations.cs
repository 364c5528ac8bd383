/*
 * Declares ListType, whose explicit values start at 1 so that default(ListType), which is 0,
 * matches no member. It also declares an internal interface of string lookups for a Node or
 * Projekt, plus two void operations on a Formplatte.
 */
using Datenmodell_EdmManager;

namespace EdmManagerTabProjekt
{
    public enum ListType
    {
        Dokumente = 1,
        Fräsprogramme = 2,
        Messprogramme = 3,
        Senkprogramme = 4
    }

    interface IUserDefinedOperations
    {
        string getLinkZuMessOrdner(Node node);
        string getLinkZuFräsOrdner(Node node);
        string getLinkZuEroOrdner(Node node);
        string getVerzeichnisNameFürFormplatten(Projekt dasProjekt, string NameFormplattenWKF);
        void AktionenNachXMLImport(Formplatte dieFormplatte);
        void AktionenNachFormplattenErzeugung(Formplatte dieFormplatte, bool wkfÖffnen);
    }
}
