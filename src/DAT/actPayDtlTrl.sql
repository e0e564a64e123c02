CREATE TABLE actPayDtlTrl (
    acmYear int NOT NULL,
    acmNo int NOT NULL,
    acmTrlNo int NOT NULL,
    acpPayYear int NOT NULL,
    acpPayNo int NOT NULL,
    acpTrlNo int NOT NULL,
    acdNo int NOT NULL,
    acdMoney float NULL,
    PRIMARY KEY (acmYear, acmNo, acmTrlNo, acpPayYear, acpPayNo, acpTrlNo, acdNo)
);
