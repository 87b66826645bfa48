using System;

namespace actual_nyugta
{
    public struct ArticleData
    {
        public uint PLUNumber;
        public String Name;
        public String Barcode;
        public uint TaxRate;
        public uint Department;
        public uint QAC;
        public uint Tariff;
        public uint Price;
        public String BarcodeOfLinkedArticle;
    }

    public struct OnlineBufferItem
    {
        public uint NumberOfPosition;
        public uint TypeOfPosition;
        public String QuantityOfSale;
        public String ValueAfterDiscSurch;
        public uint TaxRate;
        public String ValueBeforeDiscSurch;
        public String Barcode;
    }

    public struct Parameters
    {
        public uint SerialPortNumber;
        public uint TransmissionSpeed;
        public uint Mode;
        public uint CustomerCardOnline;
        public uint CustomerCardOffline;
        public uint DisplayBarcodeOfCustomerCard;
        public String TextForArticleNotFound;
        public uint CardsInPositionBuffer;
        public uint PaymentsInPositionBuffer;
        public uint CashInOutInPositionBuffer;
        public uint StornoInPositionBuffer;
        public uint DLLDebugMode;
    }

    public struct CikkNevBarcode
    {
        public int CikkId;
        public String CikkNev;
        public String Cikkszam;
        public String Barcode;  
        public int Keszlet;
        public String Afa;
        public double CikkAr;
    }

    public struct Fizmod
    {
        public int FizmodId;
        public double Osszeg;
    }
}
