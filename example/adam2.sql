CREATE TABLE Είδη (id uniqueidentifier, Κωδικός nvarchar(50), Τύπος nvarchar(50), Περιγραφή nvarchar(200), Τιμή decimal(18,2));
INSERT INTO Είδη VALUES ('3f2504e0-4f89-11d3-9a0c-0305e82c3301', 'Α001', 'Εμπόρευμα', 'Καφές ελληνικός 500g', 4.20);
INSERT INTO Είδη VALUES ('7c9e6679-7425-40de-944b-e07fc1f90ae7', 'Α002', 'Εμπόρευμα', 'Ζάχαρη λευκή 1kg', 1.35);
INSERT INTO Είδη VALUES ('16fd2706-8baf-433b-82eb-8c7fada847da', 'Υ001', 'Υπηρεσία', 'Μεταφορικά', 5.00);
